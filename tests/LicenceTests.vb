Imports Microsoft.Win32
Imports Mindjet.MindManager.Interop

''' <summary>J9, J10, J36: the About box, and commands without a usable licence.</summary>
Public Class LicenceTests

    ''' <summary>
    ''' The answer function reads the status label while the About box is still open, then closes it
    ''' with OK.
    ''' </summary>
    <Fact>
    Public Sub About_ShowsAboutBoxWithLicenceStatus()
        Using o_Host As New HostSession()
            Dim s_Status As String = ""
            Using o_Answerer As New ModalAnswerer(
                    Function(o_Form)
                        s_Status = DirectCast(o_Form, PowerMarkersMM9.frmAbout).lblLicenseStatus.Text
                        Return DialogResult.OK
                    End Function)
                o_Host.Command("About").Execute()
                ' Assert.Single returns the only window seen, so its title is the one checked.
                Assert.Equal("About PowerMarkers", Assert.Single(o_Answerer.Seen).Text)
            End Using
            ' The trial that the first start created (message 65).
            Assert.StartsWith("Licensed until ", s_Status)
        End Using
    End Sub

    <Fact>
    Public Sub WithoutLicence_EnableOpensAboutInsteadOfMarking_AndAnInvalidKeyIsReported()
        Using o_Host As New HostSession()
            ' The first start made the trial and its telltale, so without License2 no new trial comes.
            Dim s_License As String = CStr(Registry.CurrentUser.OpenSubKey(HostSession.T_OptionsKey).GetValue("License2"))
            ' The first start left a stored licence. It is kept here so the Finally can put it
            ' back.
            Assert.False(String.IsNullOrEmpty(s_License))
            Try
                ' With License2 deleted, disconnecting and connecting again makes the add-in load
                ' without a licence.
                HostSession.DeleteOption("License2")
                o_Host.Disconnect()
                o_Host.Connect()
                Dim s_Status As String = ""
                Using o_Answerer As New ModalAnswerer(
                        Function(o_Form)
                            Dim o_About As PowerMarkersMM9.frmAbout = DirectCast(o_Form, PowerMarkersMM9.frmAbout)
                            ' Typing an invalid key and clicking Enter updates the status label.
                            ' It is read before OK closes the box.
                            o_About.txtLicense.Text = "not-a-key"
                            o_About.btnEnter.PerformClick()
                            s_Status = o_About.lblLicenseStatus.Text
                            Return DialogResult.OK
                        End Function)
                    ' Without a licence, Active opens the About box, and that box is the only
                    ' modal window.
                    o_Host.Command("Active").Execute()
                    Assert.Single(o_Answerer.Seen)
                End Using
                Assert.StartsWith("The registration key is not valid", s_Status)
                Dim b_Enabled, b_Checked As Boolean
                o_Host.Command("Active").QueryState(b_Enabled, b_Checked)
                ' The command stays unchecked, and Build keeps no priority, so nothing was marked.
                Assert.False(b_Checked)
                Assert.Equal(MmTaskPriority.mmTaskPriorityNone, o_Host.Topic("Build").Task.Priority)
            Finally
                ' The licence is restored even if an assertion failed, so later sessions load
                ' licensed.
                HostSession.SetOption("License2", s_License)
            End Try
        End Using
    End Sub

End Class

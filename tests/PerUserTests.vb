Imports Microsoft.Win32

''' <summary>J6, J7: the per-user package (the template) is installed into the host's library and uninstalled.</summary>
Public Class PerUserTests

    <Fact>
    Public Sub CleanStateInstallsTemplateOnConnection_UninstallRemovesIt()
        Using o_Host As New HostSession(b_Connect:=False)
            HostSession.DeleteOption("MM9InitComplete")
            o_Host.Connect()
            Dim s_Folder As String = IO.Path.Combine(o_Host.Home, "Library", "Templates", "PowerMarkers")
            Assert.True(IO.File.Exists(IO.Path.Combine(s_Folder, "PowerMarkers.mmat")))

            ' As trace command 122 does; each folder to delete is confirmed in a message box.
            Using o_Answerer As New ModalAnswerer(Function(o_Form) DialogResult.Yes)
                PowerMarkersMM9.Utilities.o_PerUserInit.Uninstall()
                Assert.NotEmpty(o_Answerer.Seen)
            End Using
            Assert.False(IO.Directory.Exists(s_Folder))
            Assert.Equal("Uninitialisation completed OK", PowerMarkersMM9.Utilities.o_PerUserInit.StatusMessage)
        End Using
    End Sub

    ''' <summary>A library folder that can't be made fails the install, which is said and tried again at the next load.</summary>
    <Fact>
    Public Sub FailedLibraryCopy_IsReported_AndNotRecordedAsDone()
        Using o_Host As New HostSession(b_Connect:=False)
            HostSession.DeleteOption("MM9InitComplete")
            ' A file where the add-in's template folder has to go.
            Dim s_Templates As String = IO.Path.Combine(o_Host.Home, "Library", "Templates")
            IO.Directory.CreateDirectory(s_Templates)
            IO.File.WriteAllText(IO.Path.Combine(s_Templates, "PowerMarkers"), "")
            Using o_Answerer As New ModalAnswerer(Function(o_Form) DialogResult.OK)
                o_Host.Connect()
                Assert.Contains("could not be installed", ModalAnswerer.f_Text(Assert.Single(o_Answerer.Seen)))
            End Using
            Using o_Key As RegistryKey = Registry.CurrentUser.OpenSubKey(HostSession.T_OptionsKey)
                Assert.Equal("", CStr(o_Key.GetValue("MM9InitComplete", "")))
            End Using
        End Using
    End Sub

End Class

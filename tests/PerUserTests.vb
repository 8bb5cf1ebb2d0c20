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

End Class

' The host example (stand-in for the host application, not the real host): opens the map named on
' the command line in the stand-in host, loads the add-in the way the host does and shows the
' host window. Closing the window unloads the add-in.
Imports Extensibility
Imports MM = Mindjet.MindManager.Interop

Module Program

    <STAThread>
    Sub Main(a_Args As String())
        System.Windows.Forms.Application.EnableVisualStyles()
        ' Stands in for Windows, which always keeps the user's documents folder under this value (the
        ' add-in's log folder); Mono's registry has none until it is written here.
        Using o_Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders")
            If o_Key.GetValue("Personal") Is Nothing Then o_Key.SetValue("Personal", Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))
        End Using
        Dim m_App As New MM.Application()
        If a_Args.Length > 0 Then m_App.Documents.Open(IO.Path.GetFullPath(a_Args(0))).Activate()

        Dim o_AddIn As New PowerMarkersMM9.Connect()
        Dim a_Custom As Array = New Object() {}
        o_AddIn.OnConnection(m_App, ext_ConnectMode.ext_cm_AfterStartup, Nothing, a_Custom)
        o_AddIn.OnStartupComplete(a_Custom)

        Dim f_Window As New HostWindow(m_App)
        AddHandler f_Window.FormClosing, Sub()
                                            o_AddIn.OnBeginShutdown(a_Custom)
                                            o_AddIn.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, a_Custom)
                                        End Sub
        System.Windows.Forms.Application.Run(f_Window)
    End Sub

End Module

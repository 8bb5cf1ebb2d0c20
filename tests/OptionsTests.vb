Imports Microsoft.Win32
Imports Mindjet.MindManager.Interop

''' <summary>J34 options page, J3 captions from the messages file, J21 read-back, J12 button states, J11 splash, J4 log file.</summary>
Public Class OptionsTests

    Private Shared Function f_Captions(ByVal o_Host As HostSession) As String()
        Return o_Host.AddInGroup().GroupControls.Cast(Of Control).Select(Function(c) c.Command.Caption).ToArray()
    End Function

    Private Shared Function f_State(ByVal o_Host As HostSession, ByVal s_Caption As String) As String
        Dim b_Enabled, b_Checked As Boolean
        o_Host.Command(s_Caption).QueryState(b_Enabled, b_Checked)
        Return If(b_Enabled, "enabled", "disabled") & If(b_Checked, " checked", "")
    End Function

    ''' <summary>
    ''' A messages file in the current directory wins (J3); a caption with a shortcut shows it until
    ''' "Shortcuts" is unticked on the options page, whose submit saves the option and rebuilds the group.
    ''' </summary>
    <Fact>
    Public Sub OptionsPage_UntickShortcuts_SavesOptionAndRebuildsCaptions()
        Dim s_Directory As String = Environment.CurrentDirectory
        HostSession.DeleteOption("RibbonShortcuts")
        Try
            Using o_Host As New HostSession(b_Connect:=False)
                Dim s_Messages As String = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Messages.ini"))
                IO.File.WriteAllText(IO.Path.Combine(o_Host.Home, "Messages.ini"), s_Messages.Replace("110=Active", "110=Active%lf%Ctrl+E"), New Text.UTF8Encoding(True))
                Environment.CurrentDirectory = o_Host.Home
                o_Host.Connect()
                Assert.Equal("Active" & vbLf & "Ctrl+E", f_Captions(o_Host)(0))

                Dim m_Pane As OptionPane = o_Host.App.OptionPanes(1)
                m_Pane.RaiseInitializeData()
                Dim o_Form As PowerMarkersMM9.frmOptions = CType(System.Windows.Forms.Control.FromHandle(New IntPtr(m_Pane.hWnd)), PowerMarkersMM9.frmOptions)
                Assert.True(o_Form.chkRibbonShortcuts.Checked)
                o_Form.chkRibbonShortcuts.Checked = False
                Assert.True(m_Pane.RaiseValidateData())
                m_Pane.RaiseSubmit()

                Assert.Equal({"Active", "Configure", "About", "Auto", "Update", "Help"}, f_Captions(o_Host))
                Using o_Key As RegistryKey = Registry.CurrentUser.OpenSubKey(HostSession.T_OptionsKey)
                    Assert.Equal(0, o_Key.GetValue("RibbonShortcuts"))
                End Using
            End Using
        Finally
            Environment.CurrentDirectory = s_Directory
            HostSession.DeleteOption("RibbonShortcuts")
        End Try
    End Sub

    ''' <summary>J21: the default-configuration flags saved with the defaults are read back by the next load.</summary>
    <Fact>
    Public Sub DefaultConfigurationFlags_AreReadBackByTheNextLoad()
        Dim s_Names() As String = {"DefconRollupCT", "DefconIncludeFiltered", "DefconIncludeOrphans", "DefconIgnoreLegends"}
        For Each s_Name As String In s_Names
            HostSession.DeleteOption(s_Name)
        Next
        Try
            Using o_Host As New HostSession()
                With PowerMarkersMM9.Utilities.o_Options
                    ' Each the opposite of its default.
                    .DefconRollupCT = True
                    .DefconIncludeFiltered = True
                    .DefconIncludeOrphans = False
                    .DefconIgnoreLegends = False
                End With
                o_Host.Disconnect()
                o_Host.Connect()
                With PowerMarkersMM9.Utilities.o_Options
                    Assert.Equal({True, True, False, False}, {.DefconRollupCT, .DefconIncludeFiltered, .DefconIncludeOrphans, .DefconIgnoreLegends})
                End With
            End Using
        Finally
            For Each s_Name As String In s_Names
                HostSession.DeleteOption(s_Name)
            Next
        End Try
    End Sub

    ''' <summary>J12: with no map open only About and Help stay enabled (Auto mode's states: RollupTests).</summary>
    <Fact>
    Public Sub ButtonStates_WithNoMapOpen_OnlyAboutAndHelpEnabled()
        Using o_Host As New HostSession()
            Assert.Equal("enabled", f_State(o_Host, "Active"))
            o_Host.Doc.Close()
            Assert.Equal({"disabled", "disabled", "disabled", "disabled", "enabled", "enabled"},
                         {"Active", "Configure", "Auto", "Update", "About", "Help"}.Select(Function(s) f_State(o_Host, s)).ToArray())
        End Using
    End Sub

    ''' <summary>J11: with ShowSplash on, the splash opens once the host's UI has stood still for 2 s of idle.</summary>
    <Fact>
    Public Sub StillIdle_ShowsTheSplash_WhenShowSplashIsOn()
        Using o_Host As New HostSession(b_Connect:=False)
            HostSession.SetOption("ShowSplash", 1)
            Try
                ' The add-in notices a still UI once per host process; this test stands in for a fresh one.
                GetType(PowerMarkersMM9.Connect).Assembly.GetType("PowerMarkersMM9.Events") _
                    .GetField("b_UIReady", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, False)
                o_Host.Connect()
                Using o_Answerer As New ModalAnswerer(Function(f) DialogResult.OK)
                    o_Host.Idle()
                    Threading.Thread.Sleep(2100)
                    o_Host.Idle()
                    Assert.Single(o_Answerer.Seen.OfType(Of PowerMarkersMM9.frmSplash))
                End Using
            Finally
                HostSession.SetOption("ShowSplash", 0)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' J11: ticking the splash on the options page shows it at once; it stays up while the host's
    ''' idle ticks arrive, and every setting of that submit is saved.
    ''' </summary>
    <Fact>
    Public Sub OptionsPage_TickSplash_StaysUpThroughIdleAndSavesEverySetting()
        HostSession.DeleteOption("FocusWhenSelecting")
        Try
            Using o_Host As New HostSession()
                ' A UI that has stood still: idle ticks run the timed splash.
                GetType(PowerMarkersMM9.Connect).Assembly.GetType("PowerMarkersMM9.Events") _
                    .GetField("b_UIReady", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, True)
                Dim m_Pane As OptionPane = o_Host.App.OptionPanes(1)
                m_Pane.RaiseInitializeData()
                Dim o_Form As PowerMarkersMM9.frmOptions = CType(System.Windows.Forms.Control.FromHandle(New IntPtr(m_Pane.hWnd)), PowerMarkersMM9.frmOptions)
                o_Form.chkShowSplash.Checked = True
                o_Form.chkFocusWhenSelecting.Checked = True
                Dim b_UpAfterIdle As Boolean = False
                Using o_Answerer As New ModalAnswerer(Function(f)
                                                          o_Host.Idle(3)
                                                          b_UpAfterIdle = f.Visible AndAlso Not f.IsDisposed
                                                          Return DialogResult.OK
                                                      End Function)
                    m_Pane.RaiseSubmit()
                    Assert.Single(o_Answerer.Seen.OfType(Of PowerMarkersMM9.frmSplash))
                End Using
                Assert.True(b_UpAfterIdle)
                Using o_Key As RegistryKey = Registry.CurrentUser.OpenSubKey(HostSession.T_OptionsKey)
                    Assert.Equal({1, 1}, {o_Key.GetValue("ShowSplash"), o_Key.GetValue("FocusWhenSelecting")})
                End Using
            End Using
        Finally
            HostSession.SetOption("ShowSplash", 0)
            HostSession.DeleteOption("FocusWhenSelecting")
        End Try
    End Sub

    ''' <summary>J4: the LogFile option writes a log with a session header in the user's documents folder.</summary>
    <Fact>
    Public Sub LogFileOption_WritesSessionHeaderInDocuments()
        Const T_ShellFolders As String = "Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders"
        Dim s_Documents As String = IO.Path.Combine(IO.Path.GetTempPath(), "pm-tests-documents")
        Dim s_Log As String = IO.Path.Combine(s_Documents, "pm-tests.log")
        IO.Directory.CreateDirectory(s_Documents)
        IO.File.Delete(s_Log)
        Dim o_Personal As Object
        Using o_Key As RegistryKey = Registry.CurrentUser.CreateSubKey(T_ShellFolders)
            o_Personal = o_Key.GetValue("Personal")
            o_Key.SetValue("Personal", s_Documents)
        End Using
        HostSession.SetOption("LogFile", "pm-tests.log")
        Try
            Using o_Host As New HostSession()
                Assert.Contains("*** NEW SESSION ***", IO.File.ReadAllText(s_Log))
            End Using
        Finally
            HostSession.DeleteOption("LogFile")
            Using o_Key As RegistryKey = Registry.CurrentUser.CreateSubKey(T_ShellFolders)
                If o_Personal Is Nothing Then o_Key.DeleteValue("Personal", False) Else o_Key.SetValue("Personal", o_Personal)
            End Using
        End Try
    End Sub

End Class

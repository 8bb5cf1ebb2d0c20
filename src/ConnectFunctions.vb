Option Strict Off
Option Explicit On
Imports Microsoft.Win32
Imports Mindjet.MindManager.Interop

''' <summary>
''' Lifecycle handlers the add-in's connect class calls when the host loads, starts, updates or
''' unloads it.
''' </summary>
Friend Module ConnectFunctions

  ''' <summary>
  ''' Set on connection and cleared on disconnection; nothing else in this module reads it.
  ''' </summary>
  Private o_AddInInstance As Object

  ' Tasks to carry out when add-in is loaded into memory
  ' =====================================================

  Friend Sub p_OnConnection(ByVal application As Object, _
                            ByVal connectMode As Extensibility.ext_ConnectMode, _
                            ByVal addInInst As Object, _
                            ByRef custom As System.Array)

    Dim s_LoadReport As String ' Initial log messages from add-in load

    ' An empty path means no logging. It is set before the registry read so that the later Length
    ' checks never see Nothing.
    s_LogFile = "" ' Initialise to no logging

    ' Start with a default log file in case anything fails early in this procedure
    ' Try to get it from the registry
    Dim o_RegKey As RegistryKey
    ' A failed registry read is ignored, which leaves logging off instead of stopping the load.
    Try
      ' The options key is opened read-only; a missing key returns Nothing and logging stays off.
      o_RegKey = Registry.CurrentUser.OpenSubKey(My.Resources.T_OptionsRegKey, False)
      If Not (o_RegKey Is Nothing) Then
        s_LogFile = o_RegKey.GetValue("LogFile", "").ToString()
        o_RegKey.Close()
      End If
    Catch ex As Exception
    End Try
    o_RegKey = Nothing

    Try

      ' Store objects for later use
      m_MindManager = CType(application, Mindjet.MindManager.Interop.Application)
      o_AddInInstance = addInInst

      ' Load external messages from configuration files
      ' -----------------------------------------------
      s_LoadReport = f_LoadMessages()

      ' Debug log
      ' -----------------
      o_Options = New clsOptions()

      ' The log file is opened only when the registry supplied a path.
      If s_LogFile.Length > 0 Then

        p_LogFile("", "", False)

      End If

      ' Trace pane
      ' ------------------
      If o_Options.License.KeyRole = clsLicense.enumKeyRole.kr_Diagnostic Then
        o_Trace = New clsTracePane()
        o_Trace.Activated = True
        o_Trace.Visible = True
      End If
      p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Connect.OnConnection() started")
      '           Report external messages which have been loaded from configuration files
      p_Trace(clsTracePane.enumTraceLevel.trl_Normal, s_LoadReport)
      '           Any version information which doesn't show correctly in the products list
      '           or relates directly to the code we are running is also reported here
      p_Trace(clsTracePane.enumTraceLevel.trl_Normal, f_GetMessage(1))
      p_Trace(clsTracePane.enumTraceLevel.trl_Normal, "Diagnostic log file: " & s_LogFile)
      p_Trace(clsTracePane.enumTraceLevel.trl_Normal, "Windows version: " & f_GetWinVersion())
      p_Trace(clsTracePane.enumTraceLevel.trl_Normal, "Windows language: " & f_GetWindowsLanguageName())
      p_DotNetReport(clsTracePane.enumTraceLevel.trl_Normal)
      p_Trace(clsTracePane.enumTraceLevel.trl_Normal, "PowerMarkers " & f_GetPMEdition() & " " & f_GetPMBuild() & " for MindManager v" & f_GetMMTargetVersion())
      p_Trace(clsTracePane.enumTraceLevel.trl_Normal, f_GetMMEdition() & " v" & f_GetMMVersion())
      p_Trace(clsTracePane.enumTraceLevel.trl_Normal, "MindManager resource language: " & f_GetMMResourceLanguage())
      p_Trace(clsTracePane.enumTraceLevel.trl_Normal, "MindManager Object Model v" & f_GetMMOMVersion())

      ' Per-user initialisation
      ' ------------------------------------
      o_PerUserInit = New clsPerUserInit()
      p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Per-user initialisation created OK")

      o_PerUserInit.Install(False)
      ' A failed per-user install only warns the user; loading carries on.
      If Not (o_PerUserInit.Ready) Then
        MsgBox(o_PerUserInit.StatusMessage, MsgBoxStyle.Exclamation, My.Resources.T_AddInDisplayName)
      End If

      ' ProgressForm
      ' ------------
      o_frmProgress = New frmProgress()
      p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Progress form created OK")

      ' Overwrite permission form
      ' -------------------------
      o_frmOverwrite = New frmOverwrite
      p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Overwrite permission form created OK")

      ' Compatibility warning form
      ' --------------------------
      o_frmCompatibility = New frmCompatibility
      p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Compatibility warning form created OK")

      ' Date Picker form
      ' ----------------
      o_frmDatePicker = New frmDatePicker
      p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Date Picker form created OK")

      ' Create the add-in's Ribbon tab
      ' ------------------------------
      p_CreateTabGroup()
      p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Tab group created OK")

      ' Create the Hot-List task pane control
      ' -------------------------------------
      o_HotListPane = New clsHotListPane
      o_HotListPane.Activated = True
      p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Hotlist Task Pane created OK")

      ' Establish Active Legends object
      ' -------------------------------
      o_ActiveLegends = New clsActiveLegends
      p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Active Legends created OK")


      ' Initialise event handlers
      ' -------------------------
      p_CreateEvents()
      p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Events registered")

      ' Maps collection creation
      ' -------------------------
      o_Maps = New clsMaps()
      p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Maps collection created OK")

      ' Load the existing maps information into the Maps collection
      ' -----------------------------------------------------------
      o_Maps.Load()
      ' For example, three open maps give "3 existing maps loaded".
      p_Trace(clsTracePane.enumTraceLevel.trl_Debug, f_Format("%1% existing maps loaded", o_Maps.Count.ToString()))

    Catch ex As Exception

      ' Any exception skips every remaining setup step, so some of the objects above may be left
      ' as Nothing. The end marker below is still traced.
      p_HandleError("During " & My.Resources.T_AddInName & "Connect.OnConnection()", "", ex)

    End Try

    p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Connect.OnConnection() ended")

  End Sub

  ' Tasks to carry out when a COM Add-In’s list of reference paths changes.
  ' =======================================================================
  '
  Friend Sub p_OnAddInsUpdate(ByRef custom As System.Array)

    p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Connect.OnAddInsUpdate() started")

    p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Connect.OnAddInsUpdate() ended")

  End Sub

  ' Tasks to carry out when MindManager is fully started up and the user interface is fully available.
  ' ==================================================================================================
  '
  Friend Sub p_OnStartupComplete(ByRef custom As System.Array)

    p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Connect.OnStartupComplete() started")

    p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Connect.OnStartupComplete() ended")

  End Sub

  ' Tasks to perform when add-in is unloaded
  ' =========================================
  Friend Sub p_OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, _
                               ByRef custom As System.Array)

    ' This has no error handler, so an exception in any release step stops the rest of the
    ' teardown.
    p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Connect.OnDisconnection(): Started")

    ' Cancel all MindManager events
    ' -----------------------------
    p_DestroyEvents()
    p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Connect.OnDisconnection(): Events destroyed")


    ' Destroy the add-in's Ribbon tab
    ' -------------------------------
    p_DestroyHostTab()
    p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Connect.OnDisconnection(): PowerMarkers group in MM tab destroyed")

    ' Each release checks for Nothing, since a failed connection or a window never shown can leave
    ' the object unset.
    If Not (o_frmSplash Is Nothing) Then

      o_frmSplash.Dispose()
      o_frmSplash = Nothing
      p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Connect.OnDisconnection(): Splash form destroyed")

    End If

    If Not (o_frmProgress Is Nothing) Then

      o_frmProgress.Dispose()
      o_frmProgress = Nothing
      p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Connect.OnDisconnection(): Progress form destroyed")

    End If

    If Not (o_frmOverwrite Is Nothing) Then

      ' Destroy runs before Dispose, while the form is still usable.
      o_frmOverwrite.Destroy()
      o_frmOverwrite.Dispose()
      o_frmOverwrite = Nothing
      p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Connect.OnDisconnection(): Overwrite permissions form destroyed")

    End If

    If Not (o_frmCompatibility Is Nothing) Then

      o_frmCompatibility.Dispose()
      o_frmCompatibility = Nothing
      p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Connect.OnDisconnection(): Compatibility warning form destroyed")

    End If

    If Not (o_frmDatePicker Is Nothing) Then

      ' The date picker may already have been disposed, and disposing it twice is avoided.
      If Not (o_frmDatePicker.IsDisposed) Then
        o_frmDatePicker.Dispose()
      End If
      o_frmDatePicker = Nothing
      p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Connect.OnDisconnection(): Date picker form destroyed")

    End If

    If Not (o_ActiveLegends Is Nothing) Then

      o_ActiveLegends.Destroy()
      o_ActiveLegends = Nothing
      p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Connect.OnDisconnection(): Active Legends destroyed")

    End If


    If Not (o_PerUserInit Is Nothing) Then

      o_PerUserInit.Destroy()
      o_PerUserInit = Nothing
      p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Connect.OnDisconnection(): Per-user initialisation control destroyed")

    End If

    ' The trace pane is released only after the steps above have written their messages. The steps
    ' after it write none.
    If Not (o_Trace Is Nothing) Then

      o_Trace.Destroy()
      o_Trace = Nothing

    End If

    If Not (o_HotListPane Is Nothing) Then

      o_HotListPane.Destroy()
      o_HotListPane = Nothing

    End If

    If Not (o_Maps Is Nothing) Then

      o_Maps.Destroy()
      o_Maps = Nothing

    End If

    If Not (o_Options Is Nothing) Then

      o_Options.Destroy()
      o_Options = Nothing

    End If

    ' This runs whether or not the calendar was set up, and no check for Nothing is made here.
    p_DestroyCalendar()

    m_MindManager = Nothing
    o_AddInInstance = Nothing
    ' Runs a collection after all references above are cleared, so that the objects they held can
    ' be reclaimed before unload.
    System.GC.Collect()

    ' Close the debug log
    ' -------------------
    If s_LogFile.Length > 0 Then

      p_LogFile("Connect.OnDisconnection(): ended", "", False)

    End If

  End Sub

  ' Tasks to carry out when MindManager shuts down.
  ' ===============================================
  '
  Friend Sub p_OnBeginShutdown(ByRef custom As System.Array)

    p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Connect.OnBeginShutdown() started")

    p_Trace(clsTracePane.enumTraceLevel.trl_Debug, "Connect.OnBeginShutdown() ended")

  End Sub

End Module

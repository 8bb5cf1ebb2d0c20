' Keeps a timestamped trace log for the add-in and shows it in a MindManager task pane that hosts
' a frmTrace form. Trace checks each message against the current level and passes it to f_AddLine.
' f_AddLine keeps the newest line apart as a pending message, so identical consecutive messages
' only raise a repeat count. p_MergeLastMsg moves the pending line into the committed
' StringBuilder when a different message arrives, and before Clear and Copy. Messages are
' collected from construction onward, but the form and pane are only built when Activated is first
' set True; Report turns a typed command number or name into a diagnostic dump or a watch-flag
' toggle.
Option Strict On
Option Explicit On
Option Infer Off

Imports Mindjet.MindManager.Interop
Imports Microsoft.Win32

Friend Class clsTracePane

  ''' <summary>
  ''' Lower values are more severe: a message is kept when its level is at or below the current
  ''' level. The numeric value also serves as the index of the level combo on the trace form.
  ''' </summary>
  Friend Enum enumTraceLevel
    'CAUTION: numbering used in Module.p_Trace()
    trl_Unknown = -1
    trl_ERROR = 0
    trl_Normal = 1
    trl_Debug = 2
    trl_Events = 3
  End Enum

  ''' <summary>
  ''' The values are the command numbers accepted by Report, so typing 112 asks for trr_ReportMaps;
  ''' the ranges group housekeeping, reports and watch toggles.
  ''' </summary>
  Friend Enum enumTraceReports
    'CAUTION: numbering used in frmTrace.p_AddEventHandlers()
    '         Menu names are extracted automatically from text inside the quotes
    trr_Undefined = 0
    trr_Clear = 1
    trr_Help = 2
    trr_Mark = 3

    trr_ReportWatchFlags = 100
    trr_ReportRegistry = 101
    trr_ReportOptions = 102
    trr_ReportDotNet = 103
    trr_ReportSelectedTopics = 110
    trr_ReportSelectedTopicsExtended = 111
    trr_ReportMaps = 112
    trr_ReportMapMarkerSet = 113
    trr_ReportCustomIcons = 114
    trr_ReportHotList = 115
    trr_ReportTreeView = 116
    trr_ReportLicense = 117
    trr_ReportCalendar = 118
    trr_ReportTopicWrapper = 119
    trr_PerUserInstall = 120
    trr_PerUserInstallForced = 121
    trr_PerUserUninstall = 122
    trr_PerUserReport = 123

    trr_WatchEvents = 200
    trr_WatchMapUpdates = 201
  End Enum

  ''' <summary>
  ''' Values are implicit and run from 0 upward; the constructor sizes b__WatchFlags from their
  ''' count, so each value indexes its own slot.
  ''' </summary>
  Friend Enum enumWatchFlags
    'Watch flags (each flag reports on some activity)
    twf_Events 'Watching special conditions
    twf_MapUpdates
    twf_LicenseKey
  End Enum
  Private Const B_ConsolidateRepeats As Boolean = True

  Private b__Activated As Boolean = False
  ''' <summary>
  ''' Cleared by the first assignment to Activated, whatever the value, so after a deactivation
  ''' Trace adds nothing.
  ''' </summary>
  Private b__Warmup As Boolean = True 'stops reporting on activation until user requests tracing

  ''' <summary>
  ''' The pane and its two companion fields go together into TaskPane's create and destroy calls and
  ''' must stay in step.
  ''' </summary>
  Private m__TracePane As Mindjet.MindManager.Interop.TaskPane = Nothing
  Private b__TracePaneExisted As Boolean = False
  Private i__TracePaneSavedHWnd As Integer = 0
  Private o__TracePage As frmTrace = Nothing

  ''' <summary>
  ''' The newest line is held in these four fields, not yet in sb__TraceText, so repeats can update
  ''' its count in place.
  ''' </summary>
  Private s__LastStamp As String
  Private s__LastMsg As String = ""
  Private e__LastLevel As enumTraceLevel = enumTraceLevel.trl_Unknown
  Private i__LastRepeat As Integer = 0

  ''' <summary>
  ''' Committed lines separated by CRLF; the pending line is only appended by p_MergeLastMsg.
  ''' </summary>
  Private sb__TraceText As New Text.StringBuilder("")
  Private e__TraceLevel As enumTraceLevel = enumTraceLevel.trl_Debug
  Private i__WatchFlags As Integer = 0
  Private b__WatchFlags() As Boolean

  Friend Sub New()
    ' GetValues yields three values here, so UBound is 2, i__WatchFlags becomes 3 and the array
    ' gets slots 0 to 2.
    i__WatchFlags = UBound([Enum].GetValues(GetType(enumWatchFlags))) + 1
    ReDim b__WatchFlags(i__WatchFlags - 1)
    p_ClearWatchFlags()
  End Sub

  Friend Property Activated() As Boolean
    Get
      Return b__Activated
    End Get
    Set(ByVal Value As Boolean)

      b__Warmup = False

      If Value Then
        If Value <> b__Activated Then
          'first time activation
          If f_CreateTraceForm() Then
            ' The form must exist first because its window handle becomes the pane content.
            If Not f_CreateTracePane(CInt(o__TracePage.Handle), _
                                     Ribbon.f_GetImagePath(Utilities.f_GetMessage(268)), _
                                     Utilities.f_GetMessage(250), _
                                     Utilities.f_GetMessage(250)) Then
              Value = False
            End If
          End If
          If o__TracePage IsNot Nothing Then
            ' The combo index equals the numeric level, from trl_ERROR = 0 to trl_Events = 3.
            o__TracePage.CboLevel.SelectedIndex = CInt(e__TraceLevel)
            ' The command box and button are usable only at trl_Debug or trl_Events.
            o__TracePage.TxtCommand.Enabled = (e__TraceLevel >= enumTraceLevel.trl_Debug)
            o__TracePage.BtnCommand.Enabled = (e__TraceLevel >= enumTraceLevel.trl_Debug)
          End If
          ' Written through f_AddLine rather than Trace, so it is added whatever the current
          ' level.
          f_AddLine(enumTraceLevel.trl_Normal, Utilities.f_GetMessage(266), False)
        End If
        ' False when the pane could not be made, so the next activation tries again.
        b__Activated = Value
      Else
        'deactivation

        b__Activated = False
        If m__TracePane IsNot Nothing Then
          ' Logged directly, skipping the level filter, before the pane is torn down.
          f_AddLine(enumTraceLevel.trl_Normal, Utilities.f_GetMessage(267), False)
          TaskPane.f_DestroyTaskPane(m__TracePane, b__TracePaneExisted, i__TracePaneSavedHWnd)
          ' Hands focus to the first remaining task pane; the collection is indexed from 1 here.
          If m_MindManager.TaskPanes.Count > 0 Then m_MindManager.TaskPanes(1).Activate()
        End If
      End If
    End Set
  End Property

  Friend WriteOnly Property Visible() As Boolean
    Set(ByVal Value As Boolean)
      If Value Then
        If b__Activated Then
          If m__TracePane IsNot Nothing Then
            m__TracePane.Activate()
          End If
        End If
      End If
    End Set
  End Property

  Friend Property Level(Optional ByVal b_Refresh As Boolean = False) As enumTraceLevel
    Get
      Return e__TraceLevel
    End Get
    Set(ByVal Value As enumTraceLevel)
      If e__TraceLevel <> Value Then
        ' The change is logged through f_AddLine before the switch, so it is never filtered, even
        ' when the new level is lower.
        f_AddLine(enumTraceLevel.trl_Normal, Utilities.f_GetMessage(263, _
          Commons.f_CleanEnumName(Value.ToString)), False)
        e__TraceLevel = Value
        If o__TracePage IsNot Nothing Then
          o__TracePage.TxtCommand.Enabled = (e__TraceLevel >= enumTraceLevel.trl_Debug)
          o__TracePage.BtnCommand.Enabled = (e__TraceLevel >= enumTraceLevel.trl_Debug)
        End If
        ' The combo is moved to the new level only when b_Refresh is True; otherwise it is left as
        ' it is.
        If b_Refresh Then
          If o__TracePage IsNot Nothing Then
            o__TracePage.CboLevel.SelectedIndex = CInt(e__TraceLevel)
          End If
        End If

      End If
    End Set
  End Property

  Friend ReadOnly Property TimeNow() As String
    Get
      ' 24-hour time with five fractional digits, e.g. 14:03:07.12345; it stamps the first
      ' occurrence of each pending line.
      Return Format(Now(), "HH:mm:ss.fffff")
    End Get
  End Property

  ''' <summary>
  ''' Returns True when the message is filtered out or added, and False only when f_AddLine rejects
  ''' it. Example at level trl_Debug: trl_Normal (1) passes, while trl_Events (3) is dropped.
  ''' </summary>
  Friend Function Trace(ByVal e_TraceLevel As enumTraceLevel, _
                         ByVal s_Msg As String, _
                         Optional ByVal b_SuppressRepeats As Boolean = False) As Boolean
    Trace = True
    If b__Activated Or b__Warmup Then
      If e_TraceLevel = enumTraceLevel.trl_Unknown Then e_TraceLevel = e__TraceLevel
      If e_TraceLevel <= e__TraceLevel Then
        Trace = f_AddLine(e_TraceLevel, s_Msg, b_SuppressRepeats)
      End If
    End If
  End Function

  Private Function f_AddLine(ByVal e_TraceLevel As enumTraceLevel, _
                             ByVal s_Msg As String, _
                             ByVal b_SuppressRepeats As Boolean) As Boolean
    Dim s As String

    ' Empty messages are ignored and the function returns False.
    If s_Msg.Length > 0 Then
      ' A repeat needs the same text and the same level. With b_SuppressRepeats it is dropped and
      ' returns False; otherwise only the counter grows, and the stamp stays that of the first
      ' occurrence.
      If s_Msg = s__LastMsg And e_TraceLevel = e__LastLevel Then
        If b_SuppressRepeats Then
          f_AddLine = False
        Else
          i__LastRepeat = i__LastRepeat + 1
          f_AddLine = True
        End If
      Else
        ' A new message commits the pending one before replacing it.
        p_MergeLastMsg()
        s__LastStamp = TimeNow
        e__LastLevel = e_TraceLevel
        s__LastMsg = s_Msg
        i__LastRepeat = 0
        f_AddLine = True
      End If

      ' The box is rebuilt from the committed text plus the freshly rendered pending line, so a
      ' repeat rewrites the last line with its new count. Example: the same message three times
      ' gives i__LastRepeat 2 and a shown count of 3.
      If f_AddLine And Not o__TracePage Is Nothing Then
        With o__TracePage.txtTrace
          s = sb__TraceText.ToString
          If s.Length > 0 Then s = s & vbCrLf
          .Text = s & f_RenderMsg(s__LastStamp, i__LastRepeat, e__LastLevel, s__LastMsg)
        End With
        Utilities.p_ReselectActiveDocument()
      End If
    End If
  End Function

  ''' <summary>
  ''' Commits the pending line, if any, to sb__TraceText and resets it. The level becomes trl_ERROR,
  ''' but with s__LastMsg empty no non-empty message can match, so a repeat after a merge starts a
  ''' fresh line.
  ''' </summary>
  Private Sub p_MergeLastMsg()
    If s__LastMsg.Length > 0 Then
      If sb__TraceText.Length > 0 Then sb__TraceText.Append(vbCrLf)
      sb__TraceText.Append(f_RenderMsg(s__LastStamp, i__LastRepeat, e__LastLevel, s__LastMsg))
    End If
    s__LastMsg = ""
    e__LastLevel = enumTraceLevel.trl_ERROR
    i__LastRepeat = 0
  End Sub

  Private Function f_RenderMsg(ByVal s_Stamp As String, _
                               ByVal i_Repeat As Integer, _
                               ByVal e_Level As enumTraceLevel, _
                               ByVal s_Msg As String) As String

    f_RenderMsg = ""
    Try
      f_RenderMsg = Utilities.f_GetMessage(269, s_Stamp, _
                                           Commons.f_CleanEnumName(e_Level.ToString), _
                                           s_Msg)
      ' The count shown is the number of occurrences, i.e. repeats plus one.
      If i_Repeat > 0 Then f_RenderMsg = f_RenderMsg & Utilities.f_GetMessage(270, CStr(i_Repeat + 1))
    Catch ex As Exception
      ' On failure the error is shown in a message box, and whatever text was built so far,
      ' possibly empty, is returned.
      Utilities.f_MessageBox(ex.Message, MsgBoxStyle.Exclamation)
    End Try
  End Function
  Friend Sub Mark()
    p_Mark()
  End Sub

  Private Sub p_Mark(Optional ByVal s_Text As String = "")
    ' Without text the user is asked; cancelling the input box ends without tracing.
    If s_Text.Length = 0 Then If Not Utilities.f_InputBox("Marker text", s_Text) Then Exit Sub
    ' Sent through Utilities.p_Trace at trl_Normal, with surrounding whitespace trimmed.
    If s_Text.Length > 0 Then Utilities.p_Trace(enumTraceLevel.trl_Normal, Utilities.f_GetMessage(262, s_Text.Trim))
  End Sub

  Friend Property WatchFlag(ByVal e_Flag As enumWatchFlags) As Boolean
    Get
      Dim i As Integer

      i = CInt(e_Flag)
      ' Flags outside the array read as False.
      WatchFlag = ((i >= 0) And (i < i__WatchFlags))
      If WatchFlag Then WatchFlag = b__WatchFlags(i)
    End Get
    Set(ByVal b_Value As Boolean)
      Dim i As Integer

      i = CInt(e_Flag)
      ' Flags outside the array are ignored; a real change is logged at trl_Debug before it is
      ' stored.
      If (i >= 0) And (i < i__WatchFlags) Then
        If b_Value <> b__WatchFlags(i) Then
          Utilities.p_Trace(enumTraceLevel.trl_Debug, "Watch flag " & Commons.f_CleanEnumName(e_Flag.ToString) & " changed to " & b_Value.ToString)
        End If
        b__WatchFlags(i) = b_Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Resets the array directly rather than through the WatchFlag setter, so nothing is logged.
  ''' </summary>
  Private Sub p_ClearWatchFlags()
    Dim i As Integer

    For i = 0 To i__WatchFlags - 1
      b__WatchFlags(i) = False
    Next i
  End Sub

  Friend Sub Clear(ByVal b_Log As Boolean)
    ' Committing first resets the pending line, so the truncation discards it as well and the log
    ' restarts with message 265.
    p_MergeLastMsg()
    sb__TraceText.Length = 0
    f_AddLine(enumTraceLevel.trl_Normal, Utilities.f_GetMessage(265), False)
  End Sub

  Friend Sub Copy(ByVal b_Silent As Boolean)
    ' Commits the pending line so the clipboard includes it; the text box itself is not changed.
    p_MergeLastMsg()
    Clipboard.SetData(DataFormats.Text, sb__TraceText.ToString)
    If Not b_Silent Then Utilities.f_MessageBox(Utilities.f_GetMessage(264))
  End Sub

  Friend Sub Report(ByVal e_TraceLevel As enumTraceLevel, _
                    Optional ByVal e_Report As enumTraceReports = enumTraceReports.trr_Undefined, _
                    Optional ByVal s_Report As String = "")
    Dim i As Integer
    Dim o_Topic As Topic = Nothing
    Dim s As String
    Dim e As enumWatchFlags

    ' Text is parsed only when no report value was given.
    If e_Report = enumTraceReports.trr_Undefined And s_Report.Length > 0 Then
      'find what to report
      If s_Report.Trim.ToUpper = Commons.f_CleanEnumName(enumTraceReports.trr_Help.ToString).ToUpper Then
        e_Report = enumTraceReports.trr_Help
      Else
        'by index
        Try
          ' A number such as 112 maps to trr_ReportMaps. Numbers with no member pass through and
          ' match no case below, while non-numeric text makes CInt throw and falls through to the
          ' name lookup.
          e_Report = CType(CInt(s_Report.Trim), enumTraceReports)
        Catch ex As Exception
          e_Report = enumTraceReports.trr_Undefined
        End Try
        If e_Report = enumTraceReports.trr_Undefined Then
          'by name
          Try
            ' The text is prefixed with f_CleanEnumName of trr_Undefined called with True, then
            ' matched by Enum.Parse, which is case-sensitive here. Any failure leaves
            ' trr_Undefined, which matches no case.
            e_Report = CType([Enum].Parse(GetType(enumTraceReports), Commons.f_CleanEnumName(enumTraceReports.trr_Undefined.ToString, True) & s_Report), enumTraceReports)
          Catch ex As Exception
            e_Report = enumTraceReports.trr_Undefined
          End Try
        End If
      End If
    End If

    Select Case e_Report
      Case enumTraceReports.trr_Clear
        Clear(True)

      Case enumTraceReports.trr_Help
        s = "Valid trace commands:"
        For Each i In [Enum].GetValues(GetType(enumTraceReports))
          ' Lists every command except trr_Undefined as a three-digit number and cleaned name,
          ' e.g. 003 for trr_Mark.
          If i <> 0 Then Commons.p_AppendLine(s, Format(i, "000") & " = " & Commons.f_CleanEnumName([Enum].GetName(GetType(enumTraceReports), i)))
        Next
        Utilities.p_Trace(e_TraceLevel, Commons.f_Indent(s))

      Case enumTraceReports.trr_Mark
        p_Mark()

      Case enumTraceReports.trr_ReportRegistry
        Utilities.p_Trace(e_TraceLevel, f_ReportRegistry)

      Case enumTraceReports.trr_ReportWatchFlags
        s = "Watch flags report"
        For i = 0 To i__WatchFlags - 1
          e = CType(i, enumWatchFlags)
          ' One line per flag, read through the WatchFlag getter.
          s = Commons.f_Append(s, vbCrLf, Commons.f_CleanEnumName(e.ToString) & " = " & WatchFlag(e).ToString)
        Next
        Utilities.p_Trace(e_TraceLevel, s)

      Case enumTraceReports.trr_ReportDotNet
        Utilities.p_DotNetReport(e_TraceLevel)

      Case enumTraceReports.trr_WatchEvents
        ' Toggles the flag; the setter logs the change at trl_Debug.
        WatchFlag(enumWatchFlags.twf_Events) = Not WatchFlag(enumWatchFlags.twf_Events)
      Case enumTraceReports.trr_WatchMapUpdates
        WatchFlag(enumWatchFlags.twf_MapUpdates) = Not WatchFlag(enumWatchFlags.twf_MapUpdates)

      Case enumTraceReports.trr_ReportMaps
        Utilities.p_Trace(e_TraceLevel, o_Maps.Dump("", True))

      Case enumTraceReports.trr_ReportMapMarkerSet
        If o_Maps.HasValidMap Then
          ' Outside ActiveMode the marker set is reloaded before it is dumped.
          If Not o_Maps.ActiveMode Then o_Maps.ActiveMap.ManagedMarkerSet.LoadSettingsAndMarkers(True, True)
          ' %1% appears twice, so the dashed separator is placed before and after the dump.
          Utilities.p_Trace(e_TraceLevel, Commons.f_Format("%n%%1%%n%%2%%n%%1%", "------------------------", o_Maps.ActiveMap.ManagedMarkerSet.Dump("", True)))
          Utilities.p_Trace(e_TraceLevel, o_Maps.ActiveMap.ManagedMarkerSet.Check)
        Else
          Utilities.p_Trace(e_TraceLevel, "No document open")
        End If

      Case enumTraceReports.trr_ReportCustomIcons
        If o_Maps.HasValidMap Then
          Utilities.p_Trace(e_TraceLevel, o_Maps.ActiveMap.CustomIcons.Dump("", True))
        End If

      Case enumTraceReports.trr_ReportHotList
        If o_Maps.HasValidMap Then
          Utilities.p_Trace(e_TraceLevel, o_Maps.ActiveMap.HotList.Dump("", True))
        End If

      Case enumTraceReports.trr_ReportTreeView
        If o_HotListPane IsNot Nothing Then
          Utilities.p_Trace(e_TraceLevel, o_HotListPane.Dump("", True))
        End If

      Case enumTraceReports.trr_ReportOptions
        If o_Options IsNot Nothing Then
          Utilities.p_Trace(e_TraceLevel, o_Options.Dump("Option settings", True))
        End If

      Case enumTraceReports.trr_ReportLicense
          If o_Options IsNot Nothing Then
              Utilities.p_Trace(e_TraceLevel, o_Options.License.Dump("License key", True))
          End If

      Case enumTraceReports.trr_ReportCalendar
          ' The calendar is refreshed before it is dumped.
          AutoMarkers.p_RefreshCalendar()
          Utilities.p_Trace(e_TraceLevel, o_Calendar.Dump("Current calendar"))

      Case enumTraceReports.trr_ReportSelectedTopics, enumTraceReports.trr_ReportSelectedTopicsExtended
          If Utilities.f_IsDocumentActive() Then
              ' The selection is indexed from 1. Non-topic objects are skipped, and each topic
              ' gets its own signature dump, detailed only for the extended command.
              For i = 1 To m_MindManager.ActiveDocument.Selection.Count
                  If m_MindManager.ActiveDocument.Selection.Item(i).Type = MmDocumentObjectType.mmDocumentObjectTopic Then
                      o_Topic = DirectCast(m_MindManager.ActiveDocument.Selection.Item(i), Topic)
                      With New clsSignatureList(o_Topic)
                          If .Count > 0 Then
                              Utilities.p_Trace(e_TraceLevel, .Dump("", (e_Report = enumTraceReports.trr_ReportSelectedTopicsExtended)))
                          Else
                              ' Topics with no signatures are named by their cleaned, quoted text.
                              Utilities.p_Trace(e_TraceLevel, Commons.f_Format("Topic %1% is not signed", Commons.f_Quote(Utilities.f_CleanTopicText(o_Topic.Text))))
                          End If
                      End With
                  End If
              Next
          End If

      Case enumTraceReports.trr_ReportTopicWrapper
          If Utilities.f_IsDocumentActive() Then
              With m_MindManager.ActiveDocument
                  If .Selection.Count > 0 Then
                      ' Only the primary selected object is dumped, and only when it is a topic.
                      If .Selection.PrimaryObject.Type = MmDocumentObjectType.mmDocumentObjectTopic Then
                          With New clsTopicWrapper(.Selection.PrimaryTopic, False)
                              Utilities.p_Trace(e_TraceLevel, .Dump())
                          End With
                      End If
                  End If
              End With
          End If

      Case enumTraceReports.trr_PerUserInstall, enumTraceReports.trr_PerUserInstallForced
          ' The forced variant passes True to Install.
          If o_PerUserInit IsNot Nothing Then o_PerUserInit.Install(e_Report = enumTraceReports.trr_PerUserInstallForced)

      Case enumTraceReports.trr_PerUserUninstall
          If o_PerUserInit IsNot Nothing Then o_PerUserInit.Uninstall()

      Case enumTraceReports.trr_PerUserReport
          ' Always traced at trl_Debug, whatever e_TraceLevel was passed.
          If o_PerUserInit IsNot Nothing Then Utilities.p_Trace(enumTraceLevel.trl_Debug, o_PerUserInit.InitialisationLog)

    End Select
    ' Drops the reference to the last selected topic.
    o_Topic = Nothing
  End Sub

  Private Function f_ReportRegistry() As String
    Dim s As String

    ' Returns only the heading text.
    s = "Registry keys report"
    Return s
  End Function

  Private Function f_ReportRegistryKey(ByVal e_Hive As RegistryHive, _
                                       ByVal s_Key As String, _
                                       ByVal s_Value As String) As String
    'Return a string with hive name, key name and value name
    Dim o_RegKey As RegistryKey
    Dim s As String
    Dim s_V As String

    s = ""
    s_V = ""
    ' The result starts as hive, key and value name, with doubled backslashes in the key collapsed
    ' to single ones.
    f_ReportRegistryKey = e_Hive.ToString & "\" & s_Key.Replace("\\", "\") & ", " & s_Value
    Select Case e_Hive
      Case RegistryHive.ClassesRoot
        o_RegKey = Registry.ClassesRoot.OpenSubKey(s_Key, False)
      Case RegistryHive.CurrentUser
        o_RegKey = Registry.CurrentUser.OpenSubKey(s_Key, False)
      Case RegistryHive.LocalMachine
        o_RegKey = Registry.LocalMachine.OpenSubKey(s_Key, False)
      ' Other hives are not opened and report Unable to read this root. A key missing under a
      ' listed hive does the same, because OpenSubKey returns Nothing for it.
      Case Else
        o_RegKey = Nothing
    End Select
    If o_RegKey IsNot Nothing Then
      ' A missing value reads as an empty string and, like an empty value, is reported as Not
      ' found.
      s_V = o_RegKey.GetValue(s_Value, "").ToString
      o_RegKey.Close()
      o_RegKey = Nothing
      If s_V.Length > 0 Then
        f_ReportRegistryKey = f_ReportRegistryKey & " = " & s_V
      Else
        f_ReportRegistryKey = f_ReportRegistryKey & " Not found"
      End If
    Else
      f_ReportRegistryKey = f_ReportRegistryKey & " Unable to read this root"
    End If
  End Function

  Private Function f_CreateTraceForm() As Boolean
    'Return true on success.
    f_CreateTraceForm = True
    ' The form is built and loaded once; later calls reuse it.
    If o__TracePage Is Nothing Then
      'first time initialisation 
      o__TracePage = New frmTrace()
      If o__TracePage Is Nothing Then
        f_CreateTraceForm = False
      Else
        'Put in any resource-loading code or other one-time preparations
        o__TracePage.p_Load()
      End If
    End If
  End Function

  Private Function f_CreateTracePane(ByVal i_HWnd As Integer, _
                                     ByVal s_IconPath As String, _
                                     ByVal s_Caption As String, _
                                     ByVal s_TabCaption As String) As Boolean
    'Return true on success.
    f_CreateTracePane = True
    ' An existing pane is kept and counts as success.
    If m__TracePane Is Nothing Then
      f_CreateTracePane = TaskPane.f_CreateTaskPane(m__TracePane, _
                                                    b__TracePaneExisted, _
                                                    i__TracePaneSavedHWnd, _
                                                    i_HWnd, _
                                                    s_IconPath, _
                                                    s_Caption, _
                                                    s_TabCaption)
    End If
  End Function

  Private Function f_SetTracePaneHWnd(ByVal i_HWnd As Integer) As Boolean
    'Return true on success.
    f_SetTracePaneHWnd = TaskPane.f_SetTaskPaneHWnd(m__TracePane, i_HWnd)
    Utilities.p_ReselectActiveDocument()
  End Function

  Private Function f_DestroyTracePane() As Boolean
    f_DestroyTracePane = TaskPane.f_DestroyTaskPane(m__TracePane, _
                    b__TracePaneExisted, _
                    i__TracePaneSavedHWnd)
  End Function

  Private Sub p_DestroyTraceForm()
    'Release resources. Called only when the add-in is unloaded.
    If Not o__TracePage Is Nothing Then
      o__TracePage.Dispose()
      o__TracePage = Nothing
    End If
  End Sub

  Friend Sub Destroy()
    'Release resources.
    'Called only when the add-in is unloaded.
    Activated = False
    sb__TraceText = Nothing
    p_ClearWatchFlags()
    p_DestroyTraceForm()
  End Sub


End Class

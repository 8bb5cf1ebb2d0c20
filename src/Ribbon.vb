' Places a group of six command buttons on the host application's View ribbon tab, removes them
' again, and passes their clicks and state queries to the map, options and licence objects held
' elsewhere in the program. p_CreateTabGroup finds the View tab through f_MMViewTabURI and finds
' or creates the group through f_RibbonGroup. It then calls p_AddGroupButton for each button,
' which creates a Command through p_AddCommand and attaches a button to it. Each caption, image
' and tooltip is read from three consecutive message numbers starting at a base id. The commands
' are module fields declared WithEvents, so the host's UpdateState and Click events reach the
' handlers below until p_DestroyHostTabGroup releases them.
Imports Mindjet.MindManager.Interop
Module Ribbon

    ''' <summary>
    ''' Reference to the host's View tab; it is only looked up, never created or deleted by this
    ''' module.
    ''' </summary>
    Private m_HostTab As ribbonTab = Nothing
    Private m_GroupHostTab As RibbonGroup = Nothing

    Private m_BtnHostTabEnable As Mindjet.MindManager.Interop.Control = Nothing
    ''' <summary>
    ''' WithEvents binds the Handles clauses below to whatever Command this field holds, so setting
    ''' it to Nothing detaches those handlers.
    ''' </summary>
    Private WithEvents m_CmdHostTabEnable As Command = Nothing

    Private m_BtnHostTabUpdate As Mindjet.MindManager.Interop.Control = Nothing
    Private WithEvents m_CmdHostTabUpdate As Command = Nothing

    Private m_BtnHostTabAuto As Mindjet.MindManager.Interop.Control = Nothing
    Private WithEvents m_CmdHostTabAuto As Command = Nothing

    Private m_BtnHostTabConfigure As Mindjet.MindManager.Interop.Control = Nothing
    Private WithEvents m_CmdHostTabConfigure As Command = Nothing

    Private m_BtnHostTabAbout As Mindjet.MindManager.Interop.Control = Nothing
    Private WithEvents m_CmdHostTabAbout As Command = Nothing

    Private m_BtnHostTabHelp As Mindjet.MindManager.Interop.Control = Nothing
    Private WithEvents m_CmdHostTabHelp As Command = Nothing

    ''' <summary>
    ''' Name template for every created command; p_AddCommand supplies i_CommandCount as the %1%
    ''' argument.
    ''' </summary>
    Private Const T_CommandName As String = "PowerMarkers_" & "%1%"

    ''' <summary>
    ''' Incremented once per creation attempt and never reset, so rebuilding the group does not
    ''' reuse a counter value for a new command name.
    ''' </summary>
    Private i_CommandCount As Integer = 0
    ''' <summary>
    ''' Image folder cached by f_LocateImages; an empty value means it has not been computed yet.
    ''' </summary>
    Friend s_ImageBase As String = ""

    ''' <summary>
    ''' The Static variable caches the URI after the first lookup. If the host lookup throws, the
    ''' resource string is used instead. Because the cache test is on length, the lookup is retried
    ''' on each call while the result is still empty.
    ''' </summary>
    Friend Function f_MMHomeTabURI() As String
        Static s_Uri As String = ""
        If (s_Uri.Length = 0) Then
            Try
                s_Uri = m_MindManager.Ribbon.Tabs.FindRibbonTab(MmRibbonTab.mmRibbonTabMMHome).Uri
            Catch e As Exception
                s_Uri = My.Resources.T_MMHomeTabURI

            End Try
        End If
        Return s_Uri
    End Function

    ''' <summary>
    ''' Same caching and resource fallback as f_MMHomeTabURI, for the View tab; p_CreateTabGroup
    ''' uses it to place the group.
    ''' </summary>
    Friend Function f_MMViewTabURI() As String
        Static s_Uri As String = ""
        If (s_Uri.Length = 0) Then
            Try
                s_Uri = m_MindManager.Ribbon.Tabs.FindRibbonTab(MmRibbonTab.mmRibbonTabMMView).Uri
            Catch e As Exception
                s_Uri = My.Resources.T_MMViewTabURI

            End Try
        End If
        Return s_Uri
    End Function

    ''' <summary>
    ''' Same caching and resource fallback as f_MMHomeTabURI, for the Tools tab.
    ''' </summary>
    Friend Function f_MMToolsTabURI() As String
        Static s_Uri As String = ""
        If (s_Uri.Length = 0) Then
            Try
                s_Uri = m_MindManager.Ribbon.Tabs.FindRibbonTab(MmRibbonTab.mmRibbonTabMMTools).Uri
            Catch e As Exception
                s_Uri = My.Resources.T_MMToolsTabURI

            End Try
        End If
        Return s_Uri
    End Function


    Friend Sub p_CreateTabGroup()
        ' A second call first removes the earlier group, buttons and commands, so nothing is added
        ' twice.
        If m_HostTab IsNot Nothing Then p_DestroyHostTabGroup()
        ' An empty display name means the tab is only searched for; f_RibbonTab will not create
        ' it.
        m_HostTab = f_RibbonTab(f_MMViewTabURI(), "")
        If m_HostTab IsNot Nothing Then
            m_GroupHostTab = f_RibbonGroup(m_HostTab, 100)
            If m_GroupHostTab IsNot Nothing Then
                ' Each base id covers three messages (caption, image, tip), e.g. 110, 111 and 112
                ' for Enable; the group itself uses 100 to 102.
                p_AddGroupButton(m_CmdHostTabEnable, 110, m_GroupHostTab, m_BtnHostTabEnable)
                p_AddGroupButton(m_CmdHostTabConfigure, 140, m_GroupHostTab, m_BtnHostTabConfigure)
                p_AddGroupButton(m_CmdHostTabAbout, 150, m_GroupHostTab, m_BtnHostTabAbout)
                p_AddGroupButton(m_CmdHostTabAuto, 130, m_GroupHostTab, m_BtnHostTabAuto)
                p_AddGroupButton(m_CmdHostTabUpdate, 120, m_GroupHostTab, m_BtnHostTabUpdate)
                p_AddGroupButton(m_CmdHostTabHelp, 160, m_GroupHostTab, m_BtnHostTabHelp)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes the group this module created but only drops the tab reference, because the tab
    ''' belongs to the host.
    ''' </summary>
    Friend Sub p_DestroyHostTab()
        p_DestroyHostTabGroup()
        ' do not delete Host Tab: just keep a reference to it.
        If m_HostTab IsNot Nothing Then m_HostTab = Nothing
    End Sub

    Private Sub p_DestroyHostTabGroup()
        ' Destroy Host Tab objects in reverse order of creation 
        ' also: Children before Parent.

        p_DestroyButton(m_BtnHostTabEnable)
        p_DestroyCommand(m_CmdHostTabEnable)

        p_DestroyButton(m_BtnHostTabAuto)
        p_DestroyCommand(m_CmdHostTabAuto)

        p_DestroyButton(m_BtnHostTabUpdate)
        p_DestroyCommand(m_CmdHostTabUpdate)

        p_DestroyButton(m_BtnHostTabConfigure)
        p_DestroyCommand(m_CmdHostTabConfigure)

        p_DestroyButton(m_BtnHostTabAbout)
        p_DestroyCommand(m_CmdHostTabAbout)

        p_DestroyButton(m_BtnHostTabHelp)
        p_DestroyCommand(m_CmdHostTabHelp)

        ' ...then the parent (before the parent's brothers)
        p_DestroyGroup(m_GroupHostTab)
    End Sub

    ''' <summary>
    ''' ByRef so the caller's field is cleared. The field is set to Nothing even when Delete fails
    ''' and the error has been reported.
    ''' </summary>
    Private Sub p_DestroyGroup(ByRef m_Group As RibbonGroup)
        If m_Group IsNot Nothing Then
            ' delete first since I create it.
            Try
                m_Group.Delete()
            Catch e As Exception
                p_HandleError("While deleting Tab Group", m_Group.DisplayName, e)
            End Try
            m_Group = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Same pattern as p_DestroyGroup: delete, report any failure, and always clear the caller's
    ''' field.
    ''' </summary>
    Private Sub p_DestroyButton(ByRef m_Button As Mindjet.MindManager.Interop.Control)

        If m_Button IsNot Nothing Then
            ' delete first since I create it.
            Try
                m_Button.Delete()
            Catch e As Exception
                p_HandleError("While deleting button", m_Button.Caption, e)
            End Try
            m_Button = Nothing
        End If

    End Sub

    ''' <summary>
    ''' The command is not deleted from the host, only released. Because the fields are WithEvents,
    ''' this also unhooks the UpdateState and Click handlers.
    ''' </summary>
    Private Sub p_DestroyCommand(ByRef m_Command As Command)
        If m_Command IsNot Nothing Then
            m_Command = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Example: "Update%cr%Now%lf%Ctrl+U" becomes "Update Now%lf%Ctrl+U" and then "Update Now"
    ''' after cropping.
    ''' </summary>
    Friend Function f_UndoCaption(ByVal s_In As String) As String
        ' replace placeholders
        s_In = s_In.Replace("%cr%", " ")
        ' remove separator + shortcut, if any
        Return f_CropShortcut(s_In)

    End Function


    ''' <summary>
    ''' Cuts at the first line feed, then at the first "%lf%". The check is &gt; 0, so a separator
    ''' at position 0 leaves the caption whole. Example: "Enable%lf%F9" has index 6 and gives
    ''' "Enable".
    ''' </summary>
    Friend Function f_CropShortcut(ByVal s_Caption As String) As String
        Dim i_In As Int32
        For Each s_In As String In {Chr(10), "%lf%"}
            i_In = s_Caption.IndexOf(s_In)
            If i_In > 0 Then s_Caption = s_Caption.Substring(0, i_In)
        Next
        Return s_Caption
    End Function


#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Names without the large prefix set only the small image. Names with it set both sizes, and
    ''' the small file name is produced by swapping the large prefix for the small one.
    ''' </summary>
    Friend Sub p_SetCmdImage(ByRef m_Command As Command, ByVal s_Image As String)
        ' v3.0.93 recognize images size
        If s_Image.StartsWith(T_LargeImagePrefix) = False Then
            ' The folder and the name are joined directly; no separator is inserted here.
            m_Command.ImagePath = f_LocateImages() & s_Image
        Else
            If (s_Image.Length > 0) Then
                m_Command.LargeImagePath = f_GetImagePath(s_Image)
                m_Command.ImagePath = f_GetImagePath(s_Image.Replace(T_LargeImagePrefix, T_SmallImagePrefix))
            End If
        End If
    End Sub

    ''' <summary>
    ''' An empty name yields an empty path rather than the bare folder, so Groups.Add receives no
    ''' image.
    ''' </summary>
    Friend Function f_GetImagePath(ByVal s_Image As String) As String
        If (s_Image.Length = 0) Then
            Return ""
        Else
            Return f_LocateImages() & s_Image
        End If
    End Function

    ''' <summary>
    ''' Computed once from the assembly path and traced; later calls return the cached value.
    ''' </summary>
    Friend Function f_LocateImages() As String
        If (s_ImageBase.Length = 0) Then
            s_ImageBase = IO.Path.GetFullPath(f_GetAssemblyPath)
            p_Trace(clsTracePane.enumTraceLevel.trl_Normal, "Images base = " & s_ImageBase)
        End If
        Return s_ImageBase
    End Function

    ''' <summary>
    ''' Any failure is reported and Nothing is returned, so callers must check the result before
    ''' use.
    ''' </summary>
    Friend Function f_BitmapFromFile(ByVal s_File As String) As Drawing.Bitmap
        Dim s_Img As String = ""
        Try
            s_Img = f_GetImagePath(s_File)
            Return New Drawing.Bitmap(s_Img)

        Catch e As Exception
            p_HandleError("While creating bitmap from image", _
                          f_Format("File=%1%, Path=%2%", s_File, s_Img), e)
            Return Nothing

        End Try
    End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths


    ''' <summary>
    ''' Locate the ribbon tab based on its URI
    ''' Create it based on the caption if requested
    ''' </summary>
    ''' <param name="s_URI"></param>
    ''' <param name="s_DisplayName"></param>
    ''' <returns></returns>
    ''' <remarks>
    '''           Called by Startup() to locate the parent of PowerMarkers' tab
    '''</remarks>
    Private Function f_RibbonTab(ByVal s_URI As String, ByVal s_DisplayName As String) As ribbonTab
        ' A search error is reported and treated the same as not found, so the create branch below
        ' can still run.
        Dim m_Tab As ribbonTab = Nothing
        Try
            ' if tab already exists, just return its reference
            m_Tab = m_MindManager.Ribbon.Tabs.FindRibbonTabByUri(s_URI)
        Catch e As Exception
            p_HandleError("While searching for RibbonTab", s_DisplayName & "(" & s_URI & ")", e)
        End Try

        If (m_Tab Is Nothing And s_DisplayName.Length > 0) Then
            ' create the tab if search failed and if required to
            ' IMPORTANT note: I can only add tabs to the end of the Ribbon
            ' hence the use of .Add(0,...) which means 'append to end'
            Try
                m_Tab = m_MindManager.Ribbon.Tabs.Add(0, s_DisplayName, s_URI)
            Catch ex As Exception
                p_HandleError("While creating RibbonTab", s_DisplayName & "(" & s_URI & ")", ex)

            End Try
        End If
        ' Assigning to the function name sets the return value; clearing the local afterwards does
        ' not affect it.
        f_RibbonTab = m_Tab
        m_Tab = Nothing
    End Function


    ''' <summary>
    ''' Create the tab group 
    ''' </summary>
    ''' <param name="m_Tab"></param>
    ''' <param name="i_MsgBase"></param>
    ''' <returns></returns>
    ''' <remarks>Called by Startup() to create the tab group on PowerMarkers' Tab</remarks>
    Private Function f_RibbonGroup(ByVal m_Tab As ribbonTab, ByVal i_MsgBase As Integer) As RibbonGroup
        ' Group caption, image and URI come from i_MsgBase, +1 and +2. The group is only created
        ' when the caption is not empty; otherwise it is only looked up.
        Dim m_Group As RibbonGroup = Nothing
        Dim s_Caption As String = ""
        Dim s_Image As String = ""
        Dim s_Uri As String = ""
        If Not m_Tab Is Nothing Then
            s_Caption = f_GetMessage(i_MsgBase)
            s_Image = f_GetMessage(i_MsgBase + 1)
            s_Uri = f_GetMessage(i_MsgBase + 2)

            Try
                ' if tab group already exists, just return its reference
                m_Group = m_Tab.Groups.FindRibbonGroupByUri(s_Uri)
            Catch e As Exception
                p_HandleError("While searching for RibbonGroup", s_Caption & "(" & s_Uri & ")", e)
            End Try

            If (m_Group Is Nothing And s_Caption.Length > 0) Then
                ' create the tab group if search failed and if required to
                ' hence the use of .Add(0,...) which means 'append to end'
                Try
                    ' v3.0.93 recognize images size
                    m_Group = m_Tab.Groups.Add(0, s_Caption, s_Uri, f_GetImagePath(s_Image))
                Catch ex As Exception
                    p_HandleError("While creating RibbonGroup", s_Caption & "(" & s_Uri & ")", ex)

                End Try
            End If
        End If
        f_RibbonGroup = m_Group
        m_Group = Nothing
    End Function

    ''' <summary>
    ''' Calling this again is harmless: p_AddCommand leaves an existing command alone, and a button
    ''' already held is not added a second time.
    ''' </summary>
    Private Sub p_AddGroupButton(ByRef m_Command As Command, _
                                          ByVal i_MsgBase As Integer, _
                                          ByVal m_Group As RibbonGroup, _
                                          ByRef m_Button As Mindjet.MindManager.Interop.Control)
        Dim s_Caption As String = ""
        Dim s_Image As String = ""
        Dim s_Tip As String = ""

        s_Caption = f_GetMessage(i_MsgBase)
        s_Image = f_GetMessage(i_MsgBase + 1)
        s_Tip = f_GetMessage(i_MsgBase + 2)
        ' The shortcut suffix stays on the caption only when the RibbonShortcuts option is on.
        If (o_Options.RibbonShortcuts = False) Then s_Caption = f_CropShortcut(s_Caption)

        p_AddCommand(m_Command, s_Caption, s_Tip, s_Image)

        If m_Command IsNot Nothing Then
            If m_Button Is Nothing Then
                Try
                    m_Button = m_Group.GroupControls.AddButton(m_Command)
                Catch ex As Exception
                    p_HandleError("While creating Group Button", s_Caption, ex)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as p_AddGroupButton, but the button is added under an existing control, and the
    ''' caption, tip and image come from the caller, not from message ids.
    ''' </summary>
    Private Sub p_AddControlButton(ByRef m_Command As Command, _
                                 ByVal s_Caption As String, _
                                 ByVal s_Tip As String, _
                                 ByVal s_Image As String, _
                                 ByVal m_Control As Mindjet.MindManager.Interop.Control, _
                                 ByRef m_Button As Mindjet.MindManager.Interop.Control)

        p_AddCommand(m_Command, s_Caption, s_Tip, s_Image)

        If m_Command IsNot Nothing Then
            If m_Button Is Nothing Then
                Try
                    m_Button = m_Control.Controls.AddButton(m_Command)
                Catch ex As Exception
                    p_HandleError("While creating Control Button", s_Caption, ex)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Acts only when the caller's field is Nothing. The counter rises even if Commands.Add throws,
    ''' so a failed attempt leaves a gap in the numbering. The displayed caption goes through
    ''' f_MessagePlaceholders, while the undo caption is built from the raw caption by
    ''' f_UndoCaption.
    ''' </summary>
    Friend Sub p_AddCommand(ByRef m_Command As Command, ByVal s_Caption As String, ByVal s_Tip As String, ByVal s_Image As String)
        If m_Command Is Nothing Then
            i_CommandCount += 1
            Dim s_CmdName As String = f_Format(T_CommandName, i_CommandCount.ToString())
            Try
                m_Command = m_MindManager.Commands.Add(My.Resources.T_AddInName & ".Connect", s_CmdName)
            Catch ex As Exception
                m_Command = Nothing
                p_HandleError("While creating Command " & s_CmdName, s_Caption, ex)
            End Try
            If m_Command IsNot Nothing Then
                If s_Caption.Length > 0 Then
                    m_Command.Caption = f_MessagePlaceholders(s_Caption, False, True)
                    m_Command.UndoCaption = f_UndoCaption(s_Caption)
                End If
                If s_Tip.Length > 0 Then m_Command.ToolTip = f_MessagePlaceholders(s_Tip, False, True)
                If s_Image.Length > 0 Then
                    p_SetCmdImage(m_Command, s_Image)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The host calls this to refresh the button. Enable needs a valid map with a configuration,
    ''' and its checked state mirrors ActiveMode.
    ''' </summary>
    Private Sub p_CmdHostTabEnable_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdHostTabEnable.UpdateState
        If o_Maps.HasValidMap Then
            b_Enabled = o_Maps.HasConfiguration
            b_Checked = o_Maps.ActiveMode
        Else
            b_Enabled = False
            b_Checked = False
        End If
    End Sub

    Private Sub p_CmdHostTabEnable_Click() Handles m_CmdHostTabEnable.Click
        p_EnableCommand()
    End Sub

    ''' <summary>
    ''' Toggles active mode only with a usable licence; otherwise the About dialogue opens with a
    ''' count of 0.
    ''' </summary>
    Friend Sub p_EnableCommand()
        If o_Options.License.HasUsableLicense Then
            o_Maps.ChangeActiveMode(Not o_Maps.ActiveMode)
        Else ' missing or expired license
            ShowAboutDialogue(0)
        End If
    End Sub

    ''' <summary>
    ''' Manual update is enabled only while auto mode is off and the map is configured; the button
    ''' never shows as checked.
    ''' </summary>
    Private Sub p_CmdHostTabUpdate_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdHostTabUpdate.UpdateState
        If o_Maps.HasValidMap Then
            b_Enabled = (Not o_Maps.AutoMode) And o_Maps.HasConfiguration
        Else
            b_Enabled = False
        End If
        b_Checked = False
    End Sub

    Private Sub p_CmdHostTabUpdate_Click() Handles m_CmdHostTabUpdate.Click
        p_UpdateCommand()
    End Sub

    Friend Sub p_UpdateCommand()
        If o_Options.License.HasUsableLicense Then
            If Not o_Maps.Update(True) Then
            End If
        Else ' missing or expired license
            ShowAboutDialogue(0)
        End If
    End Sub
    ''' <summary>
    ''' Same enabling rule as the Enable button; the checked state mirrors AutoMode.
    ''' </summary>
    Private Sub p_CmdHostTabAuto_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdHostTabAuto.UpdateState
        If o_Maps.HasValidMap Then
            b_Enabled = o_Maps.HasConfiguration
            b_Checked = o_Maps.AutoMode
        Else
            b_Enabled = False
            b_Checked = False
        End If
    End Sub


    Private Sub p_CmdHostTabAuto_Click() Handles m_CmdHostTabAuto.Click
        p_AutoModeCommand()
    End Sub

    ''' <summary>
    ''' Same licence gate as p_EnableCommand, toggling auto mode instead.
    ''' </summary>
    Friend Sub p_AutoModeCommand()
        If o_Options.License.HasUsableLicense Then
            o_Maps.ChangeAutoMode(Not o_Maps.AutoMode)
        Else ' missing or expired license
            ShowAboutDialogue(0)
        End If
    End Sub

    ''' <summary>
    ''' While the map is active and its configuration is stale, the checked state follows
    ''' b_FlashState as advanced by p_FlashTimer, so the button blinks. Otherwise it stays
    ''' unchecked.
    ''' </summary>
    Private Sub p_CmdHostTabConfigure_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdHostTabConfigure.UpdateState

        Dim b_Flash As Boolean = False

        b_Enabled = o_Maps.HasValidMap
        If (b_Enabled = True AndAlso o_Maps.ActiveMode = True AndAlso o_Maps.ConfigIsStale = True) Then
            p_FlashTimer()
            b_Flash = b_FlashState
        End If
        b_Checked = b_Flash

    End Sub

    Private Sub p_CmdHostTabConfigure_Click() Handles m_CmdHostTabConfigure.Click
        p_ConfigureCommand()
    End Sub

    Friend Sub p_ConfigureCommand()
        If o_Options.License.HasUsableLicense Then
            Dim b_Configured As Boolean
            ' The hot-list pane is refreshed only when the configuration dialogue reports a
            ' change.
            b_Configured = o_Maps.Configure(enumMapConfigurationMethod.mcm_ConfigurationDialogue)
            If b_Configured Then o_HotListPane.UpdateControls()
        Else ' missing or expired license
            ShowAboutDialogue(0)
        End If
    End Sub

    Private Sub p_CmdHostTabAbout_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdHostTabAbout.UpdateState
        b_Enabled = True
        b_Checked = False
    End Sub

    Private Sub p_CmdHostTabAbout_Click() Handles m_CmdHostTabAbout.Click
        ShowAboutDialogue(0)
    End Sub

    ''' <summary>
    ''' Shown modally. A form opened with ShowDialog is not disposed when it closes, hence the
    ''' explicit Dispose. Licence failures pass 0, while the default is -1.
    ''' </summary>
    Friend Sub ShowAboutDialogue(Optional ByVal i_MarkerCount As Integer = -1)
        Dim o_Form As New frmAbout
        o_Form.MarkerCount = i_MarkerCount
        o_Form.ShowDialog()
        o_Form.Dispose()
        o_Form = Nothing
    End Sub


    ''' <summary>
    ''' Help is always available, with or without a map or licence.
    ''' </summary>
    Private Sub p_CmdHostTabHelp_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdHostTabHelp.UpdateState
        b_Enabled = True
        b_Checked = False
    End Sub

    Private Sub p_CmdHostTabHelp_Click() Handles m_CmdHostTabHelp.Click
        p_HelpCommand()
    End Sub

    ''' <summary>
    ''' Only a numeric context is passed on: "42" is kept, "intro" becomes empty.
    ''' </summary>
    Friend Sub p_HelpCommand(Optional ByVal s_Context As String = "")
        If IsNumeric(s_Context) = False Then s_Context = ""
        p_OpenDocument(o_Options.HelpFile, o_Options.HelpURL, s_Context)
    End Sub

    Friend Sub p_PurchaseCommand()
        p_OpenDocument(o_Options.VendorPurchaseFile, o_Options.VendorPurchaseURL)
    End Sub

    Friend Sub p_SupportCommand()
        p_OpenDocument(o_Options.SupportFile, o_Options.SupportURL)
    End Sub

    ''' <summary>
    ''' A local file is tried first and the URL only when the file is not found. b_IsCHM is set from
    ''' the configured file name before the lookup, so it also decides which opener receives the URL
    ''' fallback.
    ''' </summary>
    Friend Sub p_OpenDocument(ByVal s_File As String, ByVal s_URL As String, Optional ByVal s_Arguments As String = "")
        Dim b_IsCHM As Boolean
        Dim s_Path As String = ""

        b_IsCHM = s_File.Trim.EndsWith(T_ChmFileExt, StringComparison.CurrentCultureIgnoreCase)
        s_File = s_File.Trim
        If s_File.Length > 0 Then
            ' When the file cannot be found, path and name are both cleared so the URL branch
            ' below is taken.
            If f_FindFile(s_Path, s_File) = False Then
                s_Path = ""
                s_File = ""
            End If
        End If

        ' check URL only if we haven't found the local file
        If (s_Path & s_File).Length = 0 Then s_Path = s_URL.Trim

        ' If there is neither a found file nor a URL, nothing is opened and no error is raised.
        If (s_Path & s_File).Length > 0 Then
            If b_IsCHM Then
                p_OpenCHM(s_Path, s_File, s_Arguments)
            Else
                p_ShellExecute(s_Path, s_File, s_Arguments)
            End If
        End If
    End Sub


End Module

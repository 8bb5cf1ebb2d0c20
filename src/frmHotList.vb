Imports System.Math
Imports System.Windows.Forms

Friend Class frmHotList
    'Current map upon which auto-expose or topic auto-expand menu items are most recently checked
    Private o__Map As clsMap = Nothing


#Region "Initialising and clearing the Hotlist"

    ''' <summary>
    ''' Only drops this form's reference to its map; any trees added to Controls stay on the form.
    ''' </summary>
    Friend Sub Destroy()
        ' -----------------------------------------------------------------
        ' Purpose : Release objects
        ' Accepts : N/A
        ' Returns : N/A
        ' -----------------------------------------------------------------
        o__Map = Nothing

    End Sub

    Friend Sub Initialise()
        ' -----------------------------------------------------------------
        ' Purpose : Initialise the form
        ' Accepts : N/A
        ' Returns : N/A
        ' -----------------------------------------------------------------

        With Me
            'Wire up the toolbar buttons and their tooltips with the required properties
            .btnConfigure.Text = Ribbon.f_CropShortcut(f_GetMessage(140))
            .btnConfigure.Image = o_Options.PicConfigure
            p_SetToolTip(.tipConfigure, .btnConfigure, f_GetMessage(142))

            .btnEnable.Text = Ribbon.f_CropShortcut(f_GetMessage(110))
            .btnEnable.Image = o_Options.PicActive
            p_SetToolTip(.tipActive, .btnEnable, f_GetMessage(112))

            .btnUpdate.Text = Ribbon.f_CropShortcut(f_GetMessage(120))
            .btnUpdate.Image = o_Options.PicUpdate
            p_SetToolTip(.tipUpdate, .btnUpdate, f_GetMessage(122))

            .btnAuto.Text = Ribbon.f_CropShortcut(f_GetMessage(130))
            .btnAuto.Image = o_Options.PicAuto
            p_SetToolTip(.tipAuto, .btnAuto, f_GetMessage(132))

            .btnAbout.Text = Ribbon.f_CropShortcut(f_GetMessage(150))
            .btnAbout.Image = o_Options.PicAbout
            p_SetToolTip(.tipAbout, .btnAbout, f_GetMessage(152))

            .btnHelp.Text = Ribbon.f_CropShortcut(f_GetMessage(160))
            .btnHelp.Image = o_Options.PicHelp
            p_SetToolTip(.tipHelp, .btnHelp, f_GetMessage(162))

            ' The tree-related controls start hidden; UpdateControls shows them only when there is
            ' an active map in active mode.
            .chkTreeViewEditing.Text = f_GetMessage(286)
            p_SetToolTip(.tipChkActive, .chkTreeViewEditing, f_GetMessage(287))
            .chkTreeViewEditing.Visible = False

            .chkHideCompletedTasks.Text = f_GetMessage(295)
            p_SetToolTip(.tipShowAllTasks, .chkHideCompletedTasks, f_GetMessage(296))
            .chkHideCompletedTasks.Visible = False

            .lnkCopyTree.Text = f_GetMessage(288)
            p_SetToolTip(.tipCopy, .lnkCopyTree, f_GetMessage(289))
            .lnkCopyTree.Visible = False
            .picCopyTree.Visible = False
        End With

        'First resize the Hotlist form
        p_ResizeHotList()

        ' Now update the controls
        UpdateControls()
    End Sub

#End Region

#Region "On the hotlist - Command Button Click Events"

    Private Sub p_Enable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnable.Click
        Ribbon.p_EnableCommand()
    End Sub

    Private Sub p_Update_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Ribbon.p_UpdateCommand()
    End Sub

    Private Sub p_Auto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAuto.Click
        Ribbon.p_AutoModeCommand()
    End Sub

    Private Sub p_Configure_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfigure.Click
        Ribbon.p_ConfigureCommand()
    End Sub

    Private Sub p_About_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbout.Click
        Ribbon.ShowAboutDialogue(0)
    End Sub

    Private Sub p_Help_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        Ribbon.p_HelpCommand(f_GetMessage(285))
    End Sub

#End Region

#Region "On the hotlist - Show command button link click"

    Private Sub p_ShowHotListButtons_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkShowHotListButtons.LinkClicked
        ' Simply toggle: if showing, hide, and vice versa
        o_Options.ShowHotListButtons = Not o_Options.ShowHotListButtons
        ' The new option value decides layout, so the form is laid out again at once.
        p_ResizeHotList()
    End Sub

#End Region

#Region "On the hotlist - Check boxes - click events"

    Private Sub p_TreeviewEditing_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTreeViewEditing.CheckedChanged
        If o_Maps.HasActiveMap Then
            ' Setting Checked in UpdateControls raises this event again; the comparison turns that
            ' echo into a no-op instead of a second hotlist update.
            If Not o_Maps.TreeViewEditing = chkTreeViewEditing.Checked Then
                o_Maps.TreeViewEditing = chkTreeViewEditing.Checked
                ' Editing mode and empty-node display are kept in step, as UpdateHotList also does
                ' before each render.
                o_Maps.ActiveMap.HotList.ShowEmptyNodes = o_Maps.TreeViewEditing
                UpdateHotList()
            End If
        End If
    End Sub

    Private Sub p_HideCompletedTasks_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHideCompletedTasks.CheckedChanged
        If o_Maps.HasActiveMap Then
            ' Same echo guard as the editing box; the map update is only rerun when the value
            ' really changes and the maps are in active mode.
            If o_Maps.HideCompletedTasks <> chkHideCompletedTasks.Checked Then
                o_Maps.HideCompletedTasks = chkHideCompletedTasks.Checked
                If o_Maps.ActiveMode Then o_Maps.Update(False)
            End If
        End If
    End Sub

#End Region

#Region "On the hotlist - Copy treeview to clipboard button click"

    Private Sub p_picCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picCopyTree.Click
        p_CopyTreeView()
    End Sub

    Private Sub p_lnkCopyTree_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkCopyTree.LinkClicked
        p_CopyTreeView()
    End Sub

    Private Sub p_CopyTreeView()
        ' Reached only from the copy controls, which are visible only for an active map in active
        ' mode.
        Clipboard.SetData(DataFormats.Text, o_Maps.ActiveMap.TreeViewAsString("  "))
        f_MessageBox(f_GetMessage(290))
    End Sub

#End Region

#Region "Updating the hotlist controls"

    Friend Sub UpdateControls(Optional ByVal b_ConfigOnly As Boolean = False)
        ' -----------------------------------------------------------------
        ' Purpose : Update the hotlist controls
        ' Accepts : b_config - true if updating config controls only (not mode)
        ' Returns : N/A
        '
        ' Note :    First steps sets the property values and then the control
        '           state is updated
        ' -----------------------------------------------------------------
        '--- Declare variables
        Dim b_activeMap As Boolean = False
        Dim b_hasConfig As Boolean = False
        Dim b_configIsStale As Boolean = False
        Dim b_activeMode As Boolean = False
        Dim b_autoMode As Boolean = False
        Dim b_isTreeviewEditing As Boolean = False
        Dim b_isHideCompletedTasks As Boolean = False

        '--- Initialise; enable/disable logic remains here
        If Not o_Maps Is Nothing AndAlso o_Maps.HasValidMap Then
            b_activeMode = o_Maps.ActiveMode
            b_activeMap = o_Maps.HasActiveMap
            b_configIsStale = o_Maps.ConfigIsStale
            ' In config-only mode the other flags are not read and the block below that uses them
            ' is skipped, so only the flash colours change.
            If Not b_ConfigOnly Then
                b_hasConfig = o_Maps.HasConfiguration
                b_autoMode = o_Maps.AutoMode
                b_isTreeviewEditing = o_Maps.TreeViewEditing
                b_isHideCompletedTasks = o_Maps.HideCompletedTasks
            End If
        End If

        '--- Title bar and hotlist button flashing
        If b_activeMode And b_configIsStale Then
            p_FlashTimer()
            If o_Options.ShowHotListButtons Then
                linkShowHotListButtons.BackColor = BackColor
                If b_FlashState Then
                    btnConfigure.BackColor = Color.Gold
                Else
                    btnConfigure.BackColor = SystemColors.Control
                End If
            Else
                If b_FlashState Then
                    linkShowHotListButtons.BackColor = Color.Gold
                Else
                    linkShowHotListButtons.BackColor = BackColor
                End If
            End If

            If b_FlashState Then
                If o_Options.ShowHotListButtons Then
                    btnConfigure.BackColor = Color.Gold
                Else
                    linkShowHotListButtons.BackColor = Color.Gold
                End If
            Else
                If o_Options.ShowHotListButtons Then
                    btnConfigure.BackColor = SystemColors.Control
                Else
                    linkShowHotListButtons.BackColor = Color.WhiteSmoke
                End If
            End If
        Else
            ' Both are reset so no gold is left behind once the configuration is no longer stale
            ' or active mode ends.
            btnConfigure.BackColor = SystemColors.Control
            linkShowHotListButtons.BackColor = Color.WhiteSmoke
        End If

        If Not b_ConfigOnly Then
            '--- Configuration button
            btnConfigure.Enabled = b_activeMap

            '--- Activate button
            btnEnable.Enabled = b_activeMap And b_hasConfig
            If b_activeMode Then
                btnEnable.BackColor = Color.Gold
            Else
                btnEnable.BackColor = SystemColors.Control
            End If

            '--- Update button
            btnUpdate.Enabled = b_activeMap And Not b_autoMode And b_hasConfig
            btnUpdate.BackColor = SystemColors.Control

            '--- Auto button
            btnAuto.Enabled = b_activeMap And b_hasConfig
            If b_autoMode Then
                btnAuto.BackColor = Color.Gold
            Else
                btnAuto.BackColor = SystemColors.Control
            End If

            '--- Other buttons: Reset to no highlight
            btnAbout.BackColor = SystemColors.Control
            btnHelp.BackColor = SystemColors.Control

            '--- TreeView controls
            chkTreeViewEditing.Visible = b_activeMap And b_activeMode
            chkTreeViewEditing.Checked = b_isTreeviewEditing
            chkHideCompletedTasks.Visible = b_activeMap And b_activeMode
            chkHideCompletedTasks.Checked = b_isHideCompletedTasks
            lnkCopyTree.Visible = b_activeMap And b_activeMode
            picCopyTree.Visible = b_activeMap And b_activeMode

            ' Visibility may have changed, so the layout is redone.
            p_ResizeHotList()
        End If
    End Sub

    Friend Sub UpdateHotList()
        ' -----------------------------------------------------------------
        ' Purpose : Update the current hotlist map and the Windows Treeview control
        ' Accepts : N/A
        ' Returns : n/a
        '
        ' Note :    This method must always be called prior to updating the
        '           treeview control for the hotlist. This is particularly important
        '           where the hotlist is not in treeview editing mode
        ' -----------------------------------------------------------------
        Dim b_isValidMap As Boolean
        Dim b_activeMode As Boolean

        ' VB reads this as (o__Map Is o_Maps.ActiveMap) = False, so the block runs only when the
        ' active map differs from the one this form last showed, including the first call while
        ' o__Map is still Nothing.
        If o__Map Is o_Maps.ActiveMap = False Then
            ' The previous tree is only hidden while the collection still holds its map, so a map
            ' that has gone from the collection is never touched here.
            If o_Maps.ContainsMap(o__Map) Then
                'Hide the previous form's treeview control on this hotlist
                o__Map.TreeView.Visible = False

                ' Hide other map related controls
                chkTreeViewEditing.Visible = False
                chkHideCompletedTasks.Visible = False
                lnkCopyTree.Visible = False
                picCopyTree.Visible = False
            End If

            'Set the hotlist map for this form
            o__Map = o_Maps.ActiveMap

            ' Each map brings its own TreeView. It is added to this form once and never removed
            ' here; switching maps only hides the old tree, so trees of maps seen before stay in
            ' Controls.
            If Not o__Map Is Nothing AndAlso Me.Controls.Contains(o__Map.TreeView) = False Then
                'Add treeview to this form if its not already present
                'The Windows Treeview control is used to show hotlist contents in this form
                '   Note that this is a rich tree which shows the PM contents in a convenient manner
                Me.Controls.Add(o__Map.TreeView)
                ' A newly added tree has no position yet, so it is laid out at once between the
                ' line and the bottom controls.
                p_ResizeHotList()
            End If
        End If

        If o_Maps.ContainsMap(o__Map) Then
            'Only update the hotlist & treeview if there is a hotlist for treeview for this form
            b_isValidMap = o__Map.IsValidMap
            ' ActiveMode is only read for a valid map; otherwise it stays False and the tree is
            ' hidden below.
            If b_isValidMap Then b_activeMode = o__Map.ActiveMode

            If b_activeMode Then
                'Update the hotlist if this form's map is in active mode
                '   ... updating the hotlist then triggers updating of the treeview control
                o__Map.HotList.ShowEmptyNodes = o__Map.TreeViewEditing
                o__Map.HotList.Render()
            End If

            ' The tree is shown only while this map is in active mode, and hidden otherwise even
            ' if it was shown before.
            o__Map.TreeView.Visible = b_activeMode
        End If
    End Sub

#End Region

#Region "Resizing the hotlist"

    Private Sub frmHotList_ClientSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ClientSizeChanged
        ' -----------------------------------------------------------------
        ' Purpose : Resize Hotlist
        ' Accepts : N/A
        ' Returns : N/A
        ' -----------------------------------------------------------------
        p_ResizeHotList()
    End Sub

    Private Sub p_ResizeHotList()
        ' -----------------------------------------------------------------
        ' Purpose : Resize the hotlist
        ' Accepts : N/A
        ' Returns : N/A
        '
        ' Note :    Called from Initialise so must place it fully enough to
        '           avoid a messy set of calls to reset the size on a change.
        '           Just keep it simple!
        ' -----------------------------------------------------------------
        Const i_buttonWidth As Integer = 102
        Const i_space As Integer = 3
        Const i_pad As Integer = 6
        Dim i_left As Integer = i_pad
        ' Second button column: 6 + 102 + 3 = 111.
        Dim i_col2 As Integer = i_left + i_buttonWidth + i_space
        Dim i_buttonTop As Integer = i_pad

        With Me
            '--- Code words for the messages - layout can be dependent on language
            'Hotlist rearrangement buttons
            .linkShowHotListButtons.Text = IIf(o_Options.ShowHotListButtons _
                        , f_GetMessage(283) _
                        , f_GetMessage(284)).ToString
            .linkShowHotListButtons.Top = i_buttonTop
            .linkShowHotListButtons.Left = i_left
            ' The link's own height sets where the first button row goes; with a 13-pixel link the
            ' rows start at 22, 49 and 76, and the line lands at 106.
            i_buttonTop += .linkShowHotListButtons.Height + i_space


            'Position the hotlist buttons, if enabled by the property "ShowHotListButtons"
            If o_Options.ShowHotListButtons Then
                .btnEnable.Left = i_left
                .btnEnable.Top = i_buttonTop
                .btnEnable.Width = i_buttonWidth
                .btnEnable.Height = 24

                .btnAuto.Left = i_col2
                .btnAuto.Top = i_buttonTop
                .btnAuto.Width = i_buttonWidth
                .btnAuto.Height = 24

                i_buttonTop += 24 + i_space
                .btnConfigure.Left = i_left
                .btnConfigure.Top = i_buttonTop
                .btnConfigure.Width = i_buttonWidth
                .btnConfigure.Height = 24

                .btnUpdate.Left = i_col2
                .btnUpdate.Top = i_buttonTop
                .btnUpdate.Width = i_buttonWidth
                .btnUpdate.Height = 24

                i_buttonTop += 24 + i_space
                .btnAbout.Left = i_left
                .btnAbout.Top = i_buttonTop
                .btnAbout.Width = i_buttonWidth
                .btnAbout.Height = 24

                .btnHelp.Left = i_col2
                .btnHelp.Top = i_buttonTop
                .btnHelp.Width = i_buttonWidth
                .btnHelp.Height = 24

                ' Only applied when the buttons show; otherwise the line sits directly under the
                ' link.
                i_buttonTop += 30   'Some extra space before line
            End If

            .btnConfigure.Visible = o_Options.ShowHotListButtons
            .btnEnable.Visible = o_Options.ShowHotListButtons
            .btnUpdate.Visible = o_Options.ShowHotListButtons
            .btnAuto.Visible = o_Options.ShowHotListButtons
            .btnAbout.Visible = o_Options.ShowHotListButtons
            .btnHelp.Visible = o_Options.ShowHotListButtons
            .lblLine.Left = i_left
            .lblLine.Top = i_buttonTop
            .lblLine.Left = 6
            ' The line spans the client width less 6 pixels on each side.
            .lblLine.Width = Me.ClientRectangle.Width - 12

            'Show or hide hotlist-specific aspects
            .chkTreeViewEditing.Left = 6
            .chkHideCompletedTasks.Left = 6
            .picCopyTree.Left = 6
            .lnkCopyTree.Left = .picCopyTree.Left + .picCopyTree.Width + 6
            ' Three stacked controls plus 18 pixels, which is the two 6-pixel gaps between them
            ' and a 6-pixel bottom margin. With a 240-pixel client and heights 17, 17 and 16, the
            ' section starts at 240 - 68 = 172, the boxes sit at 172 and 195, and the icon at 218,
            ' ending 6 pixels above the bottom.
            Dim i_bottomSection As Integer = .ClientRectangle.Height - _
                (.chkTreeViewEditing.Height + .chkHideCompletedTasks.Height + .picCopyTree.Height + 18)
            .chkTreeViewEditing.Top = i_bottomSection
            .chkHideCompletedTasks.Top = .chkTreeViewEditing.Top + .chkTreeViewEditing.Height + 6
            .picCopyTree.Top = .chkHideCompletedTasks.Top + .chkHideCompletedTasks.Height + 6
            ' Centres the link on the icon; (16 - 13) / 2 = 1.5, which CInt rounds to 2.
            .lnkCopyTree.Top = .picCopyTree.Top + CInt((.picCopyTree.Height - .lnkCopyTree.Height) / 2)

            ' The tree is positioned from the active map, not from o__Map.
            If Not o_Maps Is Nothing AndAlso o_Maps.HasActiveMap Then
                o_Maps.ActiveMap.TreeView.Left = 6
                o_Maps.ActiveMap.TreeView.Top = lblLine.Top + lblLine.Height + 6
                ' The tree fills the gap between the line and the bottom section with 6 pixels on
                ' each side. With the line at 106, 1 pixel high, and the section at 172, the tree
                ' starts at 113 and is 172 - 107 - 12 = 53 high.
                o_Maps.ActiveMap.TreeView.Height = i_bottomSection - lblLine.Top - lblLine.Height - 12
                o_Maps.ActiveMap.TreeView.Width = .ClientRectangle.Width - 12
            End If

        End With

    End Sub

#End Region

#Region "Hotlist Debugging"

    Friend Function Dump(ByVal s_Prefix As String, ByVal b_Extended As Boolean) As String
        ' -----------------------------------------------------------------
        ' Purpose : Debug routine for the hotlist
        ' Accepts : s_Prefix - Prefix to the dump (current depth of recursion)
        ' Returns : string of debug text
        '
        Dim o_GroupNode As TreeNode = Nothing
        Dim o_MarkerNode As TreeNode = Nothing
        Dim o_TopicNode As TreeNode = Nothing
        Dim s_Dump As String = ""

        Try
            If o_Maps.HasActiveMap Then
                ' Each nested level adds one space to the prefix.
                s_Dump = f_Format("%1% TreeView Control %2% Nodes", s_Prefix, _
                    o_Maps.ActiveMap.TreeView.Nodes.Count.ToString _
                    )

                ' Walks exactly three levels, group, marker and topic; nodes below the topic level
                ' are not listed.
                For Each o_GroupNode In o_Maps.ActiveMap.TreeView.Nodes
                    s_Dump &= f_Format("%n%%1%Group Node: Index=%2%, Name=<%3%>, Text=<%4%>, %5% Nodes", _
                                       s_Prefix & " ", _
                                       o_GroupNode.Index.ToString, _
                                       o_GroupNode.Name, _
                                       o_GroupNode.Text, _
                                       o_GroupNode.Nodes.Count.ToString _
                                       )

                    For Each o_MarkerNode In o_GroupNode.Nodes
                        s_Dump &= f_Format("%n%%1%Marker Node: Index=%2%, Name=<%3%>, Text=<%4%>, %5% Nodes", _
                                                            s_Prefix & "  ", _
                                                            o_MarkerNode.Index.ToString, _
                                                            o_MarkerNode.Name, _
                                                            o_MarkerNode.Text, _
                                                            o_MarkerNode.Nodes.Count.ToString _
                                                            )

                        For Each o_TopicNode In o_MarkerNode.Nodes
                            s_Dump &= f_Format("%n%%1%Topic Node: Index=%2%, Name=<%3%>, Text=<%4%>", _
                                                s_Prefix & "   ", _
                                                o_TopicNode.Index.ToString, _
                                                o_TopicNode.Name, _
                                                o_TopicNode.Text _
                                                )
                        Next    ' Topic nodes

                    Next        ' Marker nodes

                Next            ' Group nodes


            End If

        Catch ex As Exception
            ' Error accessing Win Treeview
            p_HandleError("While dumping TreeView control", "", ex)
        End Try

        ' On an error the dump built so far is still returned after the error has been handled.
        o_TopicNode = Nothing
        o_MarkerNode = Nothing
        o_GroupNode = Nothing

        Return (s_Dump)
    End Function

#End Region

End Class

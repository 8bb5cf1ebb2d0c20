' Shows and edits the marker-group settings of one map. The constructor takes a clsMap and fills
' the captions. p_LoadMap then reads the map's four flags and builds one clsGroupSetting per
' marker group; each supplies four controls that become table cells in tblMarkerSet, and p_Resize
' lays everything out by hand. Checkbox handlers and each group's controls keep field copies
' current, IsEdited compares those copies with the map, and p_UnloadToMap writes them back on OK
' or when the user agrees to save on close. Import rebuilds the table after importing markers, and
' the defaults button stores the form state in the options rather than in the map.
Option Explicit On
Option Strict On

Imports Mindjet

Friend Class frmConfig

#Region "Constructor"
    ''' <summary>
    ''' Order matters: the controls must exist before captions and map values are put into them, and
    ''' the document comes from the map, so o__Map is set first. DialogResult starts as Cancel and
    ''' only turns OK after a save or an import that brought in at least one marker.
    ''' </summary>
    Friend Sub New(ByVal o_Map As clsMap)
        Me.InitializeComponent()

        Me.o__Map = o_Map
        Me.m__Document = Me.o__Map.Document

        Me.p_LoadTexts()
        Me.p_LoadMap()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
#End Region

#Region "Event delegates"
    ''' <summary>
    ''' These four handlers keep the b__ fields in step with the checkboxes. IsEdited, p_UnloadToMap
    ''' and p_SaveAsDefaultConfig read the fields, not the controls.
    ''' </summary>
    Private Sub p_RollupCT_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkRollupCT.CheckedChanged
        Me.b__RollupCT = Me.chkRollupCT.Checked
    End Sub

    Private Sub p_IncludeFiltered_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkIncludeFiltered.CheckedChanged
        Me.b__IncludeFiltered = chkIncludeFiltered.Checked
    End Sub

    Private Sub p_IncludeOrphans_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkIncludeOrphans.CheckedChanged
        Me.b__IncludeOrphans = Me.chkIncludeOrphans.Checked
    End Sub

    Private Sub p_IgnoreLegends_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkIgnoreLegends.CheckedChanged
        Me.b__IgnoreLegends = Me.chkIgnoreLegends.Checked
    End Sub

    ''' <summary>
    ''' Runs only after the user answers OK to the prompt. The result message is built from parts:
    ''' either the imported count or a failure text, then the non-imported count if it is above
    ''' zero.
    ''' </summary>
    Private Sub p_Import_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnImport.Click
        Dim s_Message As String = ""

        If Utilities.f_MessageBox(Commons.f_Format(Utilities.f_GetMessage(226)), _
                        MsgBoxStyle.OkCancel Or MsgBoxStyle.Question) = MsgBoxResult.Ok Then

            Me.UseWaitCursor = True

            ' The import works on the live document. When at least one marker came in, the table
            ' is rebuilt so the groups and marker counts reflect the new state.
            If Me.o__ImportMarkers.ImportMarkers(Me.m__Document) Then

                If Me.o__ImportMarkers.ImportedMarkers > 0 Then
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    Me.p_LoadMap()
                End If

                'report number of orphans imported
                s_Message += Utilities.f_GetMessage(337, Me.o__ImportMarkers.ImportedMarkers.ToString)

            Else
                s_Message += Utilities.f_GetMessage(338)

            End If

            'report number of markers in non-imported topics
            '   these are topics with legacy markers
            If Me.o__ImportMarkers.NonImportedMarkers > 0 Then
                s_Message += Utilities.f_GetMessage(336, Me.o__ImportMarkers.NonImportedMarkers.ToString)
            End If

            Utilities.f_MessageBox(s_Message)

            Me.UseWaitCursor = False

        End If
    End Sub

    ''' <summary>
    ''' Resets the two upper checkboxes to the add-in defaults. Each group row goes back to its last
    ''' read or written mutex value with the Unmanaged behaviour. The fields follow through the
    ''' CheckedChanged handlers.
    ''' </summary>
    Private Sub p_Clear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClear.Click
        Dim c_Count As Integer
        With Me
            .chkRollupCT.Checked = Utilities.B_DefRollupCT
            .chkIncludeFiltered.Checked = Utilities.B_DefIncludeFiltered
            For c_Count = 0 To Me.i__GroupCount - 1
                Me.o__GroupSettings(c_Count).Clear()
            Next
        End With
    End Sub

    Private Sub p_SaveAsDefaultConfig_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDefcon.Click
        p_SaveAsDefaultConfig()
    End Sub

    ''' <summary>
    ''' b__Closing is set before Close so that p_FormClosing does not ask about unsaved changes a
    ''' second time.
    ''' </summary>
    Private Sub p_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.b__Closing = True
        Me.p_Save()
        Me.Destroy()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Writes only when a map is active and something differs from the map. Nothing is written, and
    ''' DialogResult keeps its value, when the form is unchanged.
    ''' </summary>
    Private Sub p_Save()
        If Utilities.o_Maps.HasActiveMap Then
            If Me.IsEdited Then
                Me.p_UnloadToMap()
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reached by closes that do not go through the OK or Cancel buttons, such as the window's
    ''' close box. The user is asked about unsaved edits, and choosing Cancel keeps the form open.
    ''' </summary>
    Private Sub p_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If Not Me.b__Closing Then
            If Not Me.f_CancelPermission() Then
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub frmConfig_KeyDown(ByVal o_Sender As Object, ByVal o_KeyEventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Me.p_ConsumeF1Key(o_KeyEventArgs)
    End Sub

    ''' <summary>
    ''' Marking the event handled stops F1 from being processed further once help has been shown.
    ''' </summary>
    Private Sub p_ConsumeF1Key(ByRef o_KeyEventArgs As System.Windows.Forms.KeyEventArgs)
        If o_KeyEventArgs.KeyValue = Keys.F1 Then
            Me.p_MyHelp()
            o_KeyEventArgs.Handled = True
        End If
    End Sub

    Private Sub p_btnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        Me.p_MyHelp()
    End Sub

    Private Sub p_MyHelp()
        Ribbon.p_HelpCommand(Utilities.f_GetMessage(217))
    End Sub

    ''' <summary>
    ''' Closes only when f_CancelPermission allows it. Otherwise the form stays open with its edits
    ''' intact.
    ''' </summary>
    Private Sub p_Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If Me.f_CancelPermission Then
            Me.b__Closing = True
            Me.Destroy()
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Returns True without asking when nothing is edited. With edits, Yes saves and then closes,
    ''' No closes and discards the edits, and Cancel returns False so the caller keeps the form
    ''' open.
    ''' </summary>
    Private Function f_CancelPermission() As Boolean
        Dim b_HasPermission As Boolean = True
        If Me.IsEdited Then
            Select Case MsgBox(Utilities.f_GetMessage(227), _
                               MsgBoxStyle.YesNoCancel, My.Resources.T_AddInDisplayName)
                Case Is = MsgBoxResult.Yes
                    Me.p_Save()
                Case Is = MsgBoxResult.Cancel
                    b_HasPermission = False
            End Select
        End If

        Return b_HasPermission
    End Function
#End Region

    ''' <summary>
    ''' Every caption and tooltip comes from the message table by number. Button captions pass
    ''' through Ribbon.f_CropShortcut first.
    ''' </summary>
    Private Sub p_LoadTexts()
        With Me
            .Text = Utilities.f_GetMessage(200)

            'section headings
            .lblTableTitle.Text = Utilities.f_GetMessage(201)

            'checkboxes
            .chkRollupCT.Text = Utilities.f_GetMessage(203)
            Utilities.p_SetToolTip(.tipRollupCT, .chkRollupCT, Utilities.f_GetMessage(204))

            .chkIncludeFiltered.Text = Utilities.f_GetMessage(205)
            Utilities.p_SetToolTip(.tipIncludeFiltered, .chkIncludeFiltered, Utilities.f_GetMessage(206))

            'buttons
            .btnImport.Text = Utilities.f_GetMessage(207)
            Utilities.p_SetToolTip(.tipImport, .btnImport, Utilities.f_GetMessage(208))

            'checkboxes
            .chkIncludeOrphans.Text = Utilities.f_GetMessage(209)
            Utilities.p_SetToolTip(.tipIncludeOrphans, .chkIncludeOrphans, Utilities.f_GetMessage(210))

            .chkIgnoreLegends.Text = Utilities.f_GetMessage(211)
            Utilities.p_SetToolTip(.tipIgnoreLegends, .chkIgnoreLegends, Utilities.f_GetMessage(212))

            'table headings
            .lblGroupHeading.Text = Utilities.f_GetMessage(213)
            .lblMarkerCountHeading.Text = Utilities.f_GetMessage(214)
            .lblMutexHeading.Text = Utilities.f_GetMessage(215)
            .lblBehaviourHeading.Text = Utilities.f_GetMessage(216)

            'bottom bar buttons
            .btnHelp.Text = Ribbon.f_CropShortcut(Utilities.f_GetMessage(12))
            Utilities.p_SetToolTip(.tipHelp, .btnHelp, Utilities.f_GetMessage(13))

            .btnClear.Text = Ribbon.f_CropShortcut(Utilities.f_GetMessage(218))
            Utilities.p_SetToolTip(.tipClear, .btnClear, Utilities.f_GetMessage(219))

            .btnDefcon.Text = Ribbon.f_CropShortcut(Utilities.f_GetMessage(220))
            Utilities.p_SetToolTip(.tipDefcon, .btnDefcon, Utilities.f_GetMessage(221))

            .btnOK.Text = Ribbon.f_CropShortcut(Utilities.f_GetMessage(222))
            Utilities.p_SetToolTip(.tipOK, .btnOK, Utilities.f_GetMessage(223))

            .btnCancel.Text = Ribbon.f_CropShortcut(Utilities.f_GetMessage(224))
            Utilities.p_SetToolTip(.tipCancel, .btnCancel, Utilities.f_GetMessage(225))
        End With
    End Sub

    ''' <summary>
    ''' Builds the whole settings area from the current map. It can run again after an import,
    ''' because f_AddAllGroups first removes any earlier rows.
    ''' </summary>
    Private Sub p_LoadMap()
        Dim i_Group As Integer
        Dim s_ConfigTelltale As String = ""

        Me.o__Map.HasConfiguration = False

        'check the document for custom settings
        If Me.o__Map.ManagedMarkerSet.HasCustomConfig Then
            ' Maps flagged with a custom configuration get T_ConfigTelltale inserted into the
            ' group box caption next to the document name.
            s_ConfigTelltale = T_ConfigTelltale

        End If
        Me.grpSettings.Text = Utilities.f_GetMessage(202, Me.m__Document.Name, s_ConfigTelltale)

        ' With AddRows the table appends new rows as the four controls of each group are added
        ' past the existing cells.
        Me.tblMarkerSet.GrowStyle = TableLayoutPanelGrowStyle.AddRows
        Me.tblMarkerSet.AutoSize = True

        'get map settings
        Me.b__RollupCT = Me.o__Map.ManagedMarkerSet.RollupCT(False)
        Me.chkRollupCT.Checked = Me.b__RollupCT

        Me.b__IncludeFiltered = Me.o__Map.ManagedMarkerSet.IncludeFiltered(False)
        Me.chkIncludeFiltered.Checked = Me.b__IncludeFiltered

        Me.b__IncludeOrphans = Me.o__Map.ManagedMarkerSet.IncludeOrphans(False)
        Me.chkIncludeOrphans.Checked = Me.b__IncludeOrphans

        Me.b__IgnoreLegends = Me.o__Map.ManagedMarkerSet.IgnoreLegends(False)
        Me.chkIgnoreLegends.Checked = Me.b__IgnoreLegends

        'add markernames and checkboxes to table
        If Me.f_AddAllGroups > 0 Then
            ' The table is hidden while its controls are added and shown again afterwards, so it
            ' does not redraw after each addition.
            Me.tblMarkerSet.Visible = False

            For i_Group = 0 To Me.i__GroupCount - 1
                'add controls and rows to the table
                Me.tblMarkerSet.Controls.Add(Me.o__GroupSettings(i_Group).NameLabel)
                Me.tblMarkerSet.Controls.Add(Me.o__GroupSettings(i_Group).MarkerCountLabel)
                Me.tblMarkerSet.Controls.Add(Me.o__GroupSettings(i_Group).MutexCheck)
                Me.tblMarkerSet.Controls.Add(Me.o__GroupSettings(i_Group).BehaviourCombo)
            Next

            Me.tblMarkerSet.Visible = True
        End If

        ' Every row, including those added by AddRows, is switched to AutoSize so its height
        ' follows its controls.
        For i_Group = 0 To Me.tblMarkerSet.RowStyles.Count - 1
            Me.tblMarkerSet.RowStyles(i_Group).SizeType = SizeType.AutoSize
        Next

        'update positions
        Me.p_Resize()
    End Sub

    ''' <summary>
    ''' Controls are removed from the table before each clsGroupSetting drops its references. The
    ''' count is reset to 0 so that p_AddGroup refills the array from index 0. On the first call the
    ''' array is Nothing and the count is 0, so the loop does not run.
    ''' </summary>
    Private Sub p_RemoveGroupTable()
        Dim c_Count As Integer
        Me.tblMarkerSet.Visible = False
        For c_Count = Me.i__GroupCount - 1 To 0 Step -1
            Me.tblMarkerSet.Controls.Remove(Me.o__GroupSettings(c_Count).BehaviourCombo)
            Me.tblMarkerSet.Controls.Remove(Me.o__GroupSettings(c_Count).MutexCheck)
            Me.tblMarkerSet.Controls.Remove(Me.o__GroupSettings(c_Count).MarkerCountLabel)
            Me.tblMarkerSet.Controls.Remove(Me.o__GroupSettings(c_Count).NameLabel)

            Me.o__GroupSettings(c_Count).Destroy()
            Me.o__GroupSettings(c_Count) = Nothing
        Next
        Me.tblMarkerSet.Visible = True
        Me.o__GroupSettings = Nothing
        Me.i__GroupCount = 0
    End Sub

    ''' <summary>
    ''' Lays out the form from fixed offsets rather than docking. Example: with chkRollupCT 17 px
    ''' high, the second checkbox row sits at 30 + 17 + 5 = 52. The right column starts 20 px past
    ''' the wider of chkRollupCT and btnImport.
    ''' </summary>
    Private Sub p_Resize()
        Dim i_Top As Integer = 0
        Dim i_Left As Integer

        With Me
            'map settings
            'upper checkboxes
            i_Top = 30
            i_Left = 20

            .chkRollupCT.Top = i_Top
            .chkRollupCT.Left = i_Left

            .chkIncludeFiltered.Top = i_Top

            .btnImport.Left = i_Left

            i_Top += .chkRollupCT.Height + 5
            i_Left += Commons.f_HigherOf(Me.chkRollupCT.Width, Me.btnImport.Width) + 20

            .chkIncludeFiltered.Left = i_Left

            .btnImport.Top = i_Top
            .btnImport.Height = 24

            .chkIncludeOrphans.Left = i_Left

            .chkIncludeOrphans.Top = i_Top

            i_Top += .chkIncludeOrphans.Height + 5

            .chkIgnoreLegends.Left = i_Left

            .chkIgnoreLegends.Top = i_Top

            i_Top += .btnImport.Height + 20

            i_Left = 10

            .lblTableTitle.Left = i_Left
            .pnlMarkerSet.Left = i_Left
            .tblMarkerSet.Left = 0
            ' The panel is 20 px wider than the table. The group box width then follows from the
            ' panel's width plus margins.
            .pnlMarkerSet.Width = .tblMarkerSet.Width + 20
            i_Left += .pnlMarkerSet.Width + 10

            .lblTableTitle.Top = i_Top

            i_Top += .lblTableTitle.Height + 10

            .pnlMarkerSet.Top = i_Top
            .tblMarkerSet.Top = 0

            i_Top += .pnlMarkerSet.Height + 10

            'need to resize group onwards
            .grpSettings.ClientSize = New Size(i_Left, i_Top)

            i_Left = 10
            .grpSettings.Left = i_Left

            i_Left += Me.grpSettings.Width

            i_Top = 10
            .grpSettings.Top = i_Top

            i_Top += .grpSettings.Height + 10

            'position help etc and all buttons
            .btnHelp.Top = i_Top
            .btnHelp.Width = 85
            .btnHelp.Height = 24
            .btnHelp.Left = 10

            .btnClear.Top = i_Top
            .btnClear.Width = 85
            .btnClear.Height = 24
            .btnClear.Left = .btnHelp.Left + .btnHelp.Width + 10

            .btnDefcon.Top = i_Top
            .btnDefcon.Width = 128
            .btnDefcon.Height = 24
            .btnDefcon.Left = .btnClear.Left + .btnClear.Width + 10

            .btnCancel.Top = i_Top
            .btnCancel.Width = 85
            .btnCancel.Height = 24
            ' The Cancel and OK buttons are right-aligned to the group box edge. Example: a group
            ' box 500 px wide gives i_Left = 510, so Cancel sits at 425, OK at 425 - 10 - 85 =
            ' 330, and the client width becomes 520.
            .btnCancel.Left = i_Left - 85

            .btnOK.Top = i_Top
            .btnOK.Width = 85
            .btnOK.Height = 24
            .btnOK.Left = .btnCancel.Left - 10 - 85

            i_Top += .btnOK.Height + 10

            i_Left += 10

            Me.ClientSize = New Size(i_Left, i_Top)
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the group list in the order given by Utilities.e_GroupTypeOrder and returns how
    ''' many groups were added. Text-marker groups are listed only when they hold markers; groups of
    ''' every other type are listed even when empty.
    ''' </summary>
    Private Function f_AddAllGroups() As Integer
        'remove all groups from tblMarkerSet
        p_RemoveGroupTable()

        'test for the groups that matter to us
        '   cycle through all types and assemble the config table accordingly
        Dim e_Type As MindJet.MindManager.Interop.MmMapMarkerGroupType
        For Each e_Type In Utilities.e_GroupTypeOrder
            Select Case e_Type
                Case Is = MindJet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTextMarker
                    p_AddGroupType(Me.m__Document.MapMarkerGroups, e_Type, False)
                Case Else
                    p_AddGroupType(Me.m__Document.MapMarkerGroups, e_Type, True)
            End Select
        Next

        Return Me.i__GroupCount
    End Function

    ''' <summary>
    ''' Adds, in the order the document enumerates them, every group of the requested type. When
    ''' b_AddEmptyGroups is False, groups with Count = 0 are skipped.
    ''' </summary>
    Private Sub p_AddGroupType( _
            ByVal m_Groups As MindManager.Interop.MapMarkerGroups, _
            ByVal e_Type As MindManager.Interop.MmMapMarkerGroupType, _
            Optional ByVal b_AddEmptyGroups As Boolean = True)

        Dim m_Group As MindManager.Interop.MapMarkerGroup = Nothing

        For Each m_Group In m_Groups
            With m_Group
                If .Type = e_Type Then
                    If b_AddEmptyGroups Or .Count > 0 Then
                        Me.p_AddGroup(m_Group)
                    End If
                End If
            End With
        Next

        m_Group = Nothing

    End Sub

    ''' <summary>
    ''' The array grows by one slot per call. The count rises only after construction succeeds, so a
    ''' failed group leaves a trailing Nothing slot beyond i__GroupCount. Every loop stops at count
    ''' - 1 and never reaches that slot, and the next successful add overwrites it.
    ''' </summary>
    Private Sub p_AddGroup(ByVal m_Group As MindManager.Interop.MapMarkerGroup)
        Try
            ReDim Preserve Me.o__GroupSettings(Me.i__GroupCount)
            Me.o__GroupSettings(Me.i__GroupCount) = New clsGroupSetting( _
                     m_Group, _
                     Me.o__Map.ManagedMarkerSet.HasCustomConfig)
            Me.i__GroupCount += 1
        Catch o_Exception As System.Exception
            Utilities.p_HandleError("While creating clsGroupSettings", "", o_Exception)
        End Try
    End Sub

    ''' <summary>
    ''' Writes only when a map is active. The map is marked as holding a custom configuration, the
    ''' four flags are written, and then each group writes its mutex state and name suffix into the
    ''' document.
    ''' </summary>
    Private Sub p_UnloadToMap()
        Dim c_Count As Integer
        If Utilities.o_Maps.HasActiveMap Then

            Me.o__Map.ManagedMarkerSet.HasCustomConfig = True
            Me.o__Map.ManagedMarkerSet.HasConfiguration = False

            'write map settings
            Me.o__Map.ManagedMarkerSet.RollupCT(True) = Me.b__RollupCT
            Me.o__Map.ManagedMarkerSet.IncludeFiltered(True) = Me.b__IncludeFiltered
            Me.o__Map.ManagedMarkerSet.IncludeOrphans(False) = Me.b__IncludeOrphans
            Me.o__Map.ManagedMarkerSet.IgnoreLegends(False) = Me.b__IgnoreLegends

            'write groups
            For c_Count = 0 To Me.i__GroupCount - 1
                Me.o__GroupSettings(c_Count).UnloadToDocument()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Stores the form state as the defaults in the options rather than in the map. The stored
    ''' behaviour list is rebuilt from scratch, holding only groups whose behaviour is not
    ''' Unmanaged, each recorded with its type and cleaned name, and then saved.
    ''' </summary>
    Private Sub p_SaveAsDefaultConfig()
        Dim c_Count As Integer
        'save form as default settings
        Utilities.o_Options.DefconRollupCT = Me.b__RollupCT
        Utilities.o_Options.DefconIncludeFiltered = Me.b__IncludeFiltered
        Utilities.o_Options.DefconIncludeOrphans = Me.b__IncludeOrphans
        Utilities.o_Options.DefconIgnoreLegends = Me.b__IgnoreLegends

        'save defcon group settings
        Utilities.o_Options.DefconBehaviours.Clear()

        For c_Count = 0 To Me.i__GroupCount - 1
            If Not Me.o__GroupSettings(c_Count).Behaviour = Utilities.enumManagedBehaviour.mgb_Unmanaged Then
                Utilities.o_Options.DefconBehaviours.Add(Me.o__GroupSettings(c_Count).Type, _
                                                            Me.o__GroupSettings(c_Count).Name, _
                                                            Me.o__GroupSettings(c_Count).Behaviour)
            End If
        Next

        Utilities.o_Options.DefconBehaviours.Save()
    End Sub

#Region "Properties"
    ''' <summary>
    ''' True when any of the four flag fields differs from the value the map returns, or when any
    ''' group row reports a change. p_Save and f_CancelPermission rely on this to decide whether to
    ''' write or ask.
    ''' </summary>
    Friend ReadOnly Property IsEdited() As Boolean
        Get
            Dim c_Count As Integer
            'checkboxes
            Dim b_IsEdited As Boolean = Not (Me.b__RollupCT = Me.o__Map.ManagedMarkerSet.RollupCT(False))
            b_IsEdited = b_IsEdited Or Not (Me.b__IncludeFiltered = Me.o__Map.ManagedMarkerSet.IncludeFiltered(False))
            b_IsEdited = b_IsEdited Or Not (Me.b__IncludeOrphans = Me.o__Map.ManagedMarkerSet.IncludeOrphans(False))
            b_IsEdited = b_IsEdited Or Not (Me.b__IgnoreLegends = Me.o__Map.ManagedMarkerSet.IgnoreLegends(False))

            'test groups for changes
            For c_Count = 0 To Me.i__GroupCount - 1
                b_IsEdited = b_IsEdited Or Me.o__GroupSettings(c_Count).IsEdited
            Next

            Return b_IsEdited
        End Get
    End Property
#End Region

#Region " Destructor "
    ''' <summary>
    ''' Called before Close by the OK and Cancel buttons. It removes the group rows, releases the
    ''' import helper and drops the map and document references. The form cannot reload after this.
    ''' </summary>
    Friend Sub Destroy()
        p_RemoveGroupTable()
        If Not Me.o__ImportMarkers Is Nothing Then
            Me.o__ImportMarkers.Destroy()
            Me.o__ImportMarkers = Nothing
        End If
        Me.o__Map = Nothing
        Me.m__Document = Nothing
    End Sub
#End Region

#Region " Inner class "
    ''' <summary>
    ''' One table row per marker group. It owns the four controls, remembers the mutex and behaviour
    ''' last read from or written to the group (the Ref fields) for change detection, and writes its
    ''' state back into the group on save.
    ''' </summary>
    Friend Class clsGroupSetting

#Region "Constructor"
        Public Sub New(ByVal m_Group As MindManager.Interop.MapMarkerGroup, ByVal b_HasCustomConfig As Boolean)
            Me.o__NameLabel = New System.Windows.Forms.Label
            With Me.o__NameLabel
                .AutoSize = True
                ' Anchoring to all four sides makes each control stretch to fill its table cell.
                .Anchor = AnchorStyles.Bottom Or AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
                .BorderStyle = Windows.Forms.BorderStyle.None
                .TextAlign = Drawing.ContentAlignment.MiddleLeft
            End With

            Me.o__MarkerCountLabel = New System.Windows.Forms.Label
            With Me.o__MarkerCountLabel
                .AutoSize = True
                .Anchor = AnchorStyles.Bottom Or AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
                .BorderStyle = Windows.Forms.BorderStyle.None
                .TextAlign = Drawing.ContentAlignment.MiddleCenter
            End With

            Me.o__MutexCheck = New System.Windows.Forms.CheckBox
            With Me.o__MutexCheck
                .Anchor = AnchorStyles.Bottom Or AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
                .CheckAlign = Drawing.ContentAlignment.MiddleCenter
                .Text = ""
            End With

            Me.o__BehaviourCombo = New System.Windows.Forms.ComboBox
            With Me.o__BehaviourCombo
                .DropDownStyle = ComboBoxStyle.DropDownList
                .Anchor = AnchorStyles.Bottom Or AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            End With

            Me.m__Group = m_Group

            Me.e__Type = m_Group.Type
            ' The trimmed group name is cleaned before display. UnloadToDocument later rebuilds
            ' the stored name from this cleaned name plus a behaviour suffix.
            Me.s__CleanName = Utilities.f_CleanGroupName(m_Group.Name.Trim)

            With m_Group
                Me.o__NameLabel.Text = Me.s__CleanName
                Me.o__MarkerCountLabel.Text = .Count.ToString

                Me.b__IsMutex = .MutuallyExclusive
                'reference value
                Me.b__IsMutexRef = Me.b__IsMutex

            End With

            'disable mutex checkboxes for system groups
            Select Case Me.e__Type
                ' For these group types the mutex checkbox is shown but disabled, so the user
                ' cannot change exclusivity. It still displays the group's current value.
                Case Is = MindJet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor, _
                            MindJet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeFontColor, _
                            MindJet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPriority, _
                            MindJet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPercentage, _
                            MindJet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeResource, _
                            MindJet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTag, _
                            MindJet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel

                    Me.o__MutexCheck.Enabled = False
                Case Else
                    Me.o__MutexCheck.Enabled = True

            End Select

            'create behaviour
            Me.e__Behaviour = Utilities.f_ValidateGroupBehaviour( _
                        Utilities.f_GroupBehaviourFromGroup(m_Group, b_HasCustomConfig), _
                        Me.b__IsMutex, Me.e__Type)
            Me.e__BehaviourRef = Me.e__Behaviour

            ' The combo must be filled before a selection can be made, because p_SetBehaviourCombo
            ' matches by item text and selects nothing when no item matches.
            p_LoadBehaviourCombo()

            'check selected item
            Me.p_SetBehaviourCombo(Me.e__Behaviour)

            'load the state of the mutex checkbox after loading the behaviours combo
            Me.o__MutexCheck.Checked = Me.b__IsMutex


        End Sub
#End Region

#Region "Friend methods"
        ''' <summary>
        ''' The behaviour is requested as Unmanaged but goes through validation in
        ''' p_SetBehaviourCombo, and the selection changes only if a matching item exists.
        ''' </summary>
        Friend Sub Clear()
            'take values from the map config
            Me.o__MutexCheck.Checked = Me.b__IsMutexRef
            p_SetBehaviourCombo(Utilities.enumManagedBehaviour.mgb_Unmanaged)
        End Sub

        ''' <summary>
        ''' Icon groups have their ReadOnly state lifted for the write and restored afterwards.
        ''' Other types are written without touching ReadOnly.
        ''' </summary>
        Friend Sub UnloadToDocument()
            Dim b_WasReadOnly As Boolean = False

            If Me.m__Group.Type = Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon Then
                b_WasReadOnly = Me.m__Group.ReadOnly

                'lift read-only state while writing, restore it afterwards
                If b_WasReadOnly Then
                    Me.m__Group.ReadOnly = False
                End If

            End If

            'mutex value
            If Me.b__IsMutex Xor Me.b__IsMutexRef Then
                Me.m__Group.MutuallyExclusive = Me.b__IsMutex
                Me.b__IsMutexRef = Me.b__IsMutex
            End If

            'set suffix
            Me.m__Group.Name = Commons.f_Format("%1%%2%", Me.s__CleanName, Utilities.f_BehaviourToSuffix(Me.e__Behaviour))
            Me.e__BehaviourRef = Me.e__Behaviour

            If b_WasReadOnly Then
                Me.m__Group.ReadOnly = True
            End If

        End Sub

        ''' <summary>
        ''' True when either the mutex or the behaviour differs from the value last read from or
        ''' written to the document.
        ''' </summary>
        Friend ReadOnly Property IsEdited() As Boolean
            Get
                Return Not (Me.b__IsMutex = Me.b__IsMutexRef) Or _
                        Not (Me.e__Behaviour = Me.e__BehaviourRef)

            End Get
        End Property

#End Region

#Region "Properties"
        Friend ReadOnly Property Type() As MindManager.Interop.MmMapMarkerGroupType
            Get
                Return Me.e__Type
            End Get
        End Property

        Friend ReadOnly Property Name() As String
            Get
                Return Me.s__CleanName
            End Get
        End Property

        Friend ReadOnly Property NameLabel() As Label
            Get
                Return Me.o__NameLabel
            End Get
        End Property

        Friend ReadOnly Property MarkerCountLabel() As Label
            Get
                Return Me.o__MarkerCountLabel
            End Get
        End Property

#Region " mutual exclusivity "
        Friend ReadOnly Property MutexCheck() As CheckBox
            Get
                Return Me.o__MutexCheck
            End Get
        End Property

        ''' <summary>
        ''' The current behaviour is read before the reload, because reloading clears the items.
        ''' Re-selecting it then validates it against the new mutex state, so a behaviour not
        ''' allowed with that state is replaced by whatever f_ValidateGroupBehaviour returns.
        ''' </summary>
        Private Sub p_MutexCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles o__MutexCheck.CheckedChanged
            Dim e_Behaviour As Utilities.enumManagedBehaviour = Me.f_ReadBehaviourCombo()
            Me.b__IsMutex = Me.o__MutexCheck.Checked

            'load choices into the combo to match the new mutex setting
            Me.p_LoadBehaviourCombo()

            Me.p_SetBehaviourCombo(e_Behaviour)

        End Sub
#End Region

#Region " Behaviour "
        Friend ReadOnly Property Behaviour() As Utilities.enumManagedBehaviour
            Get
                Return Me.e__Behaviour
            End Get
        End Property

        Friend ReadOnly Property BehaviourCombo() As ComboBox
            Get
                Return Me.o__BehaviourCombo
            End Get
        End Property

        ''' <summary>
        ''' Items keep insertion order, with Unmanaged first. Only behaviours that
        ''' f_IsBehaviourValid accepts for this type and the current mutex state are listed, so the
        ''' list can change when the mutex box is toggled.
        ''' </summary>
        Private Sub p_LoadBehaviourCombo()
            Me.o__BehaviourCombo.Sorted = False
            Me.o__BehaviourCombo.Items.Clear()

            Me.p_AddBehaviourComboItem(Utilities.enumManagedBehaviour.mgb_Unmanaged)

            Me.p_AddBehaviourComboItem(Utilities.enumManagedBehaviour.mgb_HotListOnly)
            Me.p_AddBehaviourComboItem(Utilities.enumManagedBehaviour.mgb_OrderForwards)
            Me.p_AddBehaviourComboItem(Utilities.enumManagedBehaviour.mgb_OrderReverse)
            Me.p_AddBehaviourComboItem(Utilities.enumManagedBehaviour.mgb_Averaging)
            Me.p_AddBehaviourComboItem(Utilities.enumManagedBehaviour.mgb_Combining)

        End Sub

        Private Sub p_AddBehaviourComboItem( _
                ByVal e_Behaviour As Utilities.enumManagedBehaviour)
            If Utilities.f_IsBehaviourValid(e_Behaviour, Me.e__Type, Me.b__IsMutex) Then
                Me.o__BehaviourCombo.Items.Add(Utilities.f_BehaviourToString(e_Behaviour))
            End If

        End Sub

        Private Sub p_BehaviourCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles o__BehaviourCombo.SelectedIndexChanged
            Me.e__Behaviour = Me.f_ReadBehaviourCombo()
        End Sub

        ''' <summary>
        ''' Validates the requested behaviour, then finds its display text among the items.
        ''' SelectedIndex is assigned only when it differs, since each assignment raises
        ''' SelectedIndexChanged, which re-reads the combo into e__Behaviour. If no item matches,
        ''' the selection is left as it was.
        ''' </summary>
        Private Sub p_SetBehaviourCombo( _
                    ByVal e_Behaviour As Utilities.enumManagedBehaviour)
            Dim s_Value As String
            Dim c_Count As Integer

            Me.e__Behaviour = Utilities.f_ValidateGroupBehaviour(e_Behaviour, Me.b__IsMutex, Me.e__Type)

            'match value to table contents
            For c_Count = 0 To Me.o__BehaviourCombo.Items.Count - 1
                s_Value = Me.o__BehaviourCombo.Items.Item(c_Count).ToString
                If s_Value = Utilities.f_BehaviourToString(Me.e__Behaviour) Then

                    'at this point, we know that the value is available
                    If Me.o__BehaviourCombo.SelectedIndex = c_Count Then
                        Exit For
                    Else
                        Me.o__BehaviourCombo.SelectedIndex = c_Count
                        Exit For

                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Maps the selected display text back to a behaviour. No selection, the Unmanaged text or
        ''' any text not matched here all yield Unmanaged.
        ''' </summary>
        Private Function f_ReadBehaviourCombo() As Utilities.enumManagedBehaviour
            Dim s_Value As String
            Dim e_Behaviour As Utilities.enumManagedBehaviour = Utilities.enumManagedBehaviour.mgb_Unmanaged

            If Not Me.o__BehaviourCombo.SelectedItem Is Nothing Then
                s_Value = Me.o__BehaviourCombo.SelectedItem.ToString

                'read selected item
                Select Case s_Value
                    Case Is = Utilities.f_BehaviourToString(Utilities.enumManagedBehaviour.mgb_HotListOnly)
                        e_Behaviour = Utilities.enumManagedBehaviour.mgb_HotListOnly

                    Case Is = Utilities.f_BehaviourToString(Utilities.enumManagedBehaviour.mgb_OrderForwards)
                        e_Behaviour = Utilities.enumManagedBehaviour.mgb_OrderForwards

                    Case Is = Utilities.f_BehaviourToString(Utilities.enumManagedBehaviour.mgb_OrderReverse)
                        e_Behaviour = Utilities.enumManagedBehaviour.mgb_OrderReverse

                    Case Is = Utilities.f_BehaviourToString(Utilities.enumManagedBehaviour.mgb_Averaging)
                        e_Behaviour = Utilities.enumManagedBehaviour.mgb_Averaging

                    Case Is = Utilities.f_BehaviourToString(Utilities.enumManagedBehaviour.mgb_Combining)
                        e_Behaviour = Utilities.enumManagedBehaviour.mgb_Combining

                End Select
            End If

            Return e_Behaviour

        End Function
#End Region
#End Region

#Region "Destructors"
        ''' <summary>
        ''' Only drops references. p_RemoveGroupTable removes the controls from the table before
        ''' calling this.
        ''' </summary>
        Friend Sub Destroy()
            Me.o__NameLabel = Nothing
            Me.o__MarkerCountLabel = Nothing
            Me.o__MutexCheck = Nothing
            Me.o__BehaviourCombo = Nothing

            Me.m__Group = Nothing

        End Sub

#End Region

#Region "Member declarations"
        ''' <summary>
        ''' The Ref fields hold the values last read from or written to the group; the plain fields
        ''' hold the user's current choice.
        ''' </summary>
        Private m__Group As MindManager.Interop.MapMarkerGroup = Nothing
        Private s__CleanName As String = ""
        Private b__IsMutex As Boolean = False
        Private b__IsMutexRef As Boolean = False
        Private e__Type As MindManager.Interop.MmMapMarkerGroupType
        Private o__NameLabel As Label = Nothing
        Private o__MarkerCountLabel As Label = Nothing
        Private WithEvents o__MutexCheck As CheckBox = Nothing
        Private WithEvents o__BehaviourCombo As ComboBox = Nothing
        Private e__Behaviour As Utilities.enumManagedBehaviour
        Private e__BehaviourRef As Utilities.enumManagedBehaviour
#End Region

    End Class
#End Region

#Region "Constants"
    'shown in the settings caption when the map holds custom settings
    Private Const T_ConfigTelltale As String = "* "
#End Region

#Region "Member declarations"
    'Document variables
    Private o__Map As clsMap = Nothing
    ''' <summary>
    ''' Set once in the constructor from o__Map and cleared by Destroy.
    ''' </summary>
    Private m__Document As MindManager.Interop.Document = Nothing

    'icon group control variables
    Private b__RollupCT As Boolean
    ''' <summary>
    ''' These field copies of the checkboxes are compared with the map by IsEdited.
    ''' </summary>
    Private b__IncludeFiltered As Boolean
    Private b__IncludeOrphans As Boolean
    Private b__IgnoreLegends As Boolean

    'working variables for the groups on the table
    Private i__GroupCount As Integer = 0

    'declare array of ManagedIconGroups
    Private o__GroupSettings() As clsGroupSetting

    'flag to indicate that the form has been saved, so don't ask about saving lists again
    Private b__Closing As Boolean = False

    ''' <summary>
    ''' Created together with the form, so the import button works without setup; Destroy releases
    ''' it.
    ''' </summary>
    Private o__ImportMarkers As New clsImportMarkers
#End Region

End Class

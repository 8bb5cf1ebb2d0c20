''' <summary>
''' Asks the user what to do with one imported marker: import it, skip it, skip its whole group, or
''' cancel. The caller first calls LoadMarker, which clears the previous decision and fills in the
''' name, caption and icon for the marker's group type. After the form closes, the caller reads
''' Permission and MarkerName, and Destroy releases the tinted swatch bitmap. Each button stores its
''' decision before closing the form, and FormClosing turns a decision still at imp_None into
''' imp_Cancel, so closing the form any other way counts as a cancel.
''' </summary>
Friend Class frmImportMarker
    ''' <summary>
    ''' Tinted swatch bitmap created by p_SetSwatch, kept here so that it can be swapped out and
    ''' finally disposed by Destroy.
    ''' </summary>
    Private o__IconBitMap As Bitmap = Nothing
    ''' <summary>
    ''' The user's decision, reset to imp_None by LoadMarker and set by whichever button closes the
    ''' form.
    ''' </summary>
    Private e__Permission As clsImportMarkers.enumImportMarkerPermission

    Private Sub p_ImportMarker_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With Me
            ' All captions and tooltips are fetched by message number, and button captions pass
            ' through f_CropShortcut before use.
            .Text = Utilities.f_GetMessage(300)
            .lblMarkerNameCaption.Text = Utilities.f_GetMessage(301)
            .btnHelp.Text = Ribbon.f_CropShortcut(Utilities.f_GetMessage(12))
            Utilities.p_SetToolTip(.tipHelp, .btnHelp, Utilities.f_GetMessage(13))
            .btnImport.Text = Ribbon.f_CropShortcut(Utilities.f_GetMessage(302))
            Utilities.p_SetToolTip(.tipImport, .btnImport, Utilities.f_GetMessage(303))
            .btnSkipMarker.Text = Ribbon.f_CropShortcut(Utilities.f_GetMessage(304))
            Utilities.p_SetToolTip(.tipSkipMarker, .btnSkipMarker, Utilities.f_GetMessage(305))
            .btnSkipGroup.Text = Ribbon.f_CropShortcut(Utilities.f_GetMessage(306))
            Utilities.p_SetToolTip(.tipSkipGroup, .btnSkipGroup, Utilities.f_GetMessage(307))
            .btnCancel.Text = Ribbon.f_CropShortcut(Utilities.f_GetMessage(308))
            Utilities.p_SetToolTip(.tipCancel, .btnCancel, Utilities.f_GetMessage(309))
        End With
    End Sub
    Private Sub frmImportMarker_KeyDown(ByVal o_Sender As Object, ByVal o_KeyEventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        p_ConsumeF1Key(o_KeyEventArgs)
    End Sub
    Private Sub p_ConsumeF1Key(ByRef o_KeyEventArgs As KeyEventArgs)
        ' F1 opens the same help as the Help button and is marked handled so it goes no further.
        If o_KeyEventArgs.KeyValue = Keys.F1 Then
            p_MyHelp()
            o_KeyEventArgs.Handled = True
        End If
    End Sub
    Private Sub p_Help_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        p_MyHelp()
    End Sub
    Private Sub p_MyHelp()
        Ribbon.p_HelpCommand(Utilities.f_GetMessage(339))
    End Sub
    Private Sub p_MarkerName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMarkerName.TextChanged
        ' Import is enabled only when the typed name has a non-blank character, so a name of only
        ' spaces keeps it disabled.
        btnImport.Enabled = txtMarkerName.Text.Trim().Length > 0
    End Sub
    Private Sub p_Import_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
        ' Each button sets the decision before Close so that FormClosing sees a value other than
        ' imp_None and keeps it.
        e__Permission = clsImportMarkers.enumImportMarkerPermission.imp_Import
        Me.Close()
    End Sub
    Private Sub p_SkipMarker_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSkipMarker.Click
        e__Permission = clsImportMarkers.enumImportMarkerPermission.imp_SkipMarker
        Me.Close()
    End Sub
    Private Sub p_SkipGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSkipGroup.Click
        e__Permission = clsImportMarkers.enumImportMarkerPermission.imp_SkipGroup
        Me.Close()
    End Sub
    Private Sub p_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        e__Permission = clsImportMarkers.enumImportMarkerPermission.imp_Cancel
        Me.Close()
    End Sub
    Private Sub frmImportMarker_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A close without a button click leaves imp_None, which is recorded as imp_Cancel.
        If e__Permission = clsImportMarkers.enumImportMarkerPermission.imp_None Then
            e__Permission = clsImportMarkers.enumImportMarkerPermission.imp_Cancel
        End If
    End Sub

    Friend ReadOnly Property MarkerName() As String
        Get
            ' Reads the textbox even when the label is shown, which works because p_SetMarkerName
            ' puts the same text in both; a 45-character trimmed name comes back as its first 40
            ' characters.
            Dim s_MarkerName As String = txtMarkerName.Text.Trim
            If s_MarkerName.Length > 40 Then
                s_MarkerName = s_MarkerName.Substring(0, 40)
            End If
            Return s_MarkerName
        End Get
    End Property
    Friend ReadOnly Property Permission() As clsImportMarkers.enumImportMarkerPermission
        Get
            Return e__Permission
        End Get
    End Property
    Friend Sub LoadMarker(ByRef o_ImportMarker As clsImportMarkers.structImportedMarker)

        ' Cleared so that a decision from an earlier marker cannot carry over when the form is
        ' loaded again.
        e__Permission = clsImportMarkers.enumImportMarkerPermission.imp_None

        p_SetMarkerName(o_ImportMarker.s__MarkerName)

        ' Each group type sets the caption and either a named resource image or a tinted swatch; a
        ' group type not listed here leaves the caption and image from the previous marker
        ' unchanged.
        Select Case o_ImportMarker.e__GroupType
            Case Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPriority
                lblIconCaption.Text = Utilities.f_GetMessage(310)
                ' The marker's numeric value is mapped to an image name, so each priority or
                ' percentage level shows its own icon.
                p_SetImage(Utilities.f_IndexToPriorityName(o_ImportMarker.i__Value))
            Case Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPercentage
                lblIconCaption.Text = Utilities.f_GetMessage(312)
                p_SetImage(Utilities.f_IndexToPercentCompleteName(o_ImportMarker.i__Value))
            Case Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeFlag, _
                Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeSmartTag
                lblIconCaption.Text = Utilities.f_GetMessage(315)
                p_SetImage("label_16")
            Case Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeResource
                lblIconCaption.Text = Utilities.f_GetMessage(317)
                p_SetImage("resource_16")
            Case Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeStamp
                lblIconCaption.Text = Utilities.f_GetMessage(318)
                p_SetImage("label_16")
            Case Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeOther, _
                Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeUser, _
                Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon
                lblIconCaption.Text = Utilities.f_GetMessage(319)
                Dim e_IconType As Mindjet.MindManager.Interop.MmIconType = o_ImportMarker.e__IconType
                ' Only system icons show an image here, using s__Value as the resource name.
                If e_IconType = Mindjet.MindManager.Interop.MmIconType.mmIconTypeSystemIcon Then
                    p_SetImage(o_ImportMarker.s__Value)
                Else
                    ' An empty name makes p_SetImage hide the picture box.
                    p_SetImage("")
                End If
            Case Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeLineColor
                lblIconCaption.Text = Utilities.f_GetMessage(320)
                ' The line colour, line style, fill colour and font colour groups all tint the
                ' same swatch image with the marker's ARGB value.
                p_SetSwatch("swatch_16", o_ImportMarker.i__ARGBValue)
            Case Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeLineStyle
                lblIconCaption.Text = Utilities.f_GetMessage(321)
                p_SetSwatch("swatch_16", o_ImportMarker.i__ARGBValue)
            Case Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor, _
                Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeFontColor
                lblIconCaption.Text = Utilities.f_GetMessage(322)
                p_SetSwatch("swatch_16", o_ImportMarker.i__ARGBValue)
            Case Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel
                lblIconCaption.Text = Utilities.f_GetMessage(323)
                p_SetImage("label_16")
        End Select
    End Sub
    Private Sub p_SetMarkerName(Optional ByVal s_MarkerName As String = "")
        With Me
            ' A supplied name is shown read-only in the label; an empty one shows the textbox so
            ' the user can type a name. A supplied name of only spaces shows the label but leaves
            ' Import disabled.
            .txtMarkerName.Visible = s_MarkerName.Length = 0
            .txtMarkerName.Text = s_MarkerName
            .lblMarkerName.Visible = s_MarkerName.Length > 0
            .lblMarkerName.Text = s_MarkerName
            .btnImport.Enabled = s_MarkerName.Trim().Length > 0
        End With
    End Sub
    Private Sub p_SetImage(ByVal s_ImageName As String)
        ' An empty name hides the picture box; any other name is cleaned by f_CleanImageName and
        ' looked up in the resources.
        If s_ImageName.Length = 0 Then
            picIcon.Visible = False
        Else
            picIcon.Visible = True
            picIcon.Image = CType(My.Resources.ResourceManager.GetObject(Utilities.f_CleanImageName(s_ImageName)), System.Drawing.Bitmap)
        End If
    End Sub
    Private Sub p_SetSwatch(ByVal s_ImageName As String, ByVal i_ARGBValue As Integer)
        Try
            ' The swatch is tinted on a new bitmap held in o__IconBitMap, so that Destroy can
            ' dispose of it later. The previous one is disposed once it is no longer shown.
            Dim o_OldBitMap As System.Drawing.Bitmap = o__IconBitMap
            ' The resource image is copied into a new bitmap, so the tint is applied to the copy
            ' and not to the image returned by the resource manager.
            o__IconBitMap = New System.Drawing.Bitmap(CType(My.Resources.ResourceManager.GetObject(Utilities.f_CleanImageName(s_ImageName)), System.Drawing.Bitmap))
            ' If f_ModifyBitmap returns False, the picture box keeps its earlier image, although
            ' the new bitmap is still held in the field.
            If Utilities.f_ModifyBitmap(o__IconBitMap, i_ARGBValue) Then
                picIcon.Image = o__IconBitMap
            End If
            ' The old bitmap is disposed only when it is no longer the displayed image, so the
            ' picture box never draws a disposed bitmap.
            If o_OldBitMap IsNot Nothing AndAlso o_OldBitMap IsNot picIcon.Image Then o_OldBitMap.Dispose()
            picIcon.Visible = True
        Catch ex As Exception
            ' Failures are passed to p_HandleError instead of being raised to the caller of
            ' LoadMarker.
            Utilities.p_HandleError("While in p_SetSwatch()", "", ex)
        End Try
    End Sub
    Friend Sub Destroy()
        ' Setting the field to Nothing after disposing means a second call to Destroy does
        ' nothing.
        If o__IconBitMap IsNot Nothing Then
            o__IconBitMap.Dispose()
            o__IconBitMap = Nothing
        End If
    End Sub
End Class

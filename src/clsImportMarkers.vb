Option Strict On
Option Explicit On

Imports Mindjet.MindManager.Interop

''' <summary>
''' Imports the orphan markers of a map: resources, categories, fill and text colours and stock
''' icons that topics carry but that no marker group of the map holds. Each distinct marker is
''' offered once through frmImportMarker (import, skip marker, skip group, cancel); an accepted
''' marker is added to the map's group of its type, which is created when the map has none. The
''' configuration dialogue (frmConfig) owns one instance and reads the two counts afterwards.
''' Priority and percent-complete markers are never orphans, since the host's task groups hold
''' all of them. Custom icons and text labels cannot be listed through the host's topic objects,
''' so they are not offered.
''' </summary>
Public Class clsImportMarkers

#Region "Enumerations and structures"
    ''' <summary>
    ''' Answer of frmImportMarker for one marker. imp_None means the form was not answered yet;
    ''' the form turns a close without an answer into imp_Cancel.
    ''' </summary>
    Public Enum enumImportMarkerPermission
        imp_None
        imp_Import
        imp_SkipMarker
        imp_SkipGroup
        imp_Cancel
    End Enum

    ''' <summary>
    ''' One marker offered for import, as frmImportMarker.LoadMarker reads it. e__GroupType is the
    ''' type of the group that receives the marker. Text markers carry their text in s__MarkerName
    ''' and s__Value; colour markers have no name and carry their colour in i__ARGBValue; stock
    ''' icons have no name and carry the icon in i__Value.
    ''' </summary>
    Public Structure structImportedMarker
        Friend s__MarkerName As String
        Friend e__GroupType As MmMapMarkerGroupType
        Friend e__IconType As MmIconType
        Friend i__ARGBValue As Integer
        Friend i__Value As Integer
        Friend s__Value As String
    End Structure
#End Region

#Region "Internal Fields"
    Private i__ImportedMarkers As Integer = 0
    Private i__NonImportedMarkers As Integer = 0

    ' Distinct orphan markers in the order they were met, with the number of topics carrying each
    Private o__Candidates As List(Of structImportedMarker) = Nothing
    Private o__Occurrences As List(Of Integer) = Nothing
    Private o__CandidateKeys As Dictionary(Of String, Integer) = Nothing

    ' Keys of the markers the map's groups already hold
    Private o__HeldKeys As HashSet(Of String) = Nothing
#End Region

#Region "Friend Methods"
    ''' <summary>
    ''' Runs the whole import on m_Document. Returns False when the user cancelled before anything
    ''' was imported, or when the map could not be read; frmConfig then reports that nothing was
    ''' imported. A run that found nothing to import, or where every marker was skipped, returns
    ''' True with ImportedMarkers = 0. NonImportedMarkers counts the markers left on topics: every
    ''' occurrence of a marker that was skipped, not asked for after a cancel, or failed to import.
    ''' </summary>
    Friend Function ImportMarkers(ByVal m_Document As Document) As Boolean
        Dim b_Result As Boolean = True
        Dim b_Cancelled As Boolean = False
        Dim o_SkippedGroups As New List(Of MmMapMarkerGroupType)
        Dim o_Form As frmImportMarker = Nothing
        Dim o_Marker As structImportedMarker
        Dim i_Candidate As Integer

        Me.i__ImportedMarkers = 0
        Me.i__NonImportedMarkers = 0
        Me.p_ClearCandidates()

        Try
            Me.p_ReadHeldMarkers(m_Document)
            Me.p_FindOrphanMarkers(m_Document)

            If Me.o__Candidates.Count > 0 Then
                o_Form = New frmImportMarker
                For i_Candidate = 0 To Me.o__Candidates.Count - 1
                    o_Marker = Me.o__Candidates(i_Candidate)

                    ' After a cancel, or for a skipped group, the marker is not asked for but
                    ' counted as left on its topics.
                    If b_Cancelled OrElse o_SkippedGroups.Contains(o_Marker.e__GroupType) Then
                        Me.i__NonImportedMarkers += Me.o__Occurrences(i_Candidate)
                        Continue For
                    End If

                    o_Form.LoadMarker(o_Marker)
                    o_Form.ShowDialog()

                    Select Case o_Form.Permission
                        Case enumImportMarkerPermission.imp_Import
                            If Me.f_AddMarker(m_Document, o_Marker, o_Form.MarkerName) Then
                                Me.i__ImportedMarkers += 1
                            Else
                                Me.i__NonImportedMarkers += Me.o__Occurrences(i_Candidate)
                            End If
                        Case enumImportMarkerPermission.imp_SkipMarker
                            Me.i__NonImportedMarkers += Me.o__Occurrences(i_Candidate)
                        Case enumImportMarkerPermission.imp_SkipGroup
                            o_SkippedGroups.Add(o_Marker.e__GroupType)
                            Me.i__NonImportedMarkers += Me.o__Occurrences(i_Candidate)
                        Case Else
                            ' imp_Cancel; the form never leaves imp_None after it closes
                            b_Cancelled = True
                            Me.i__NonImportedMarkers += Me.o__Occurrences(i_Candidate)
                    End Select
                Next
            End If

            ' Markers imported before a cancel stay in the map, so the run still counts as done.
            b_Result = Not (b_Cancelled AndAlso Me.i__ImportedMarkers = 0)

        Catch ex As Exception
            p_HandleError("In clsImportMarkers.ImportMarkers()", "", ex)
            b_Result = False
        End Try

        If o_Form IsNot Nothing Then
            o_Form.Destroy()
            o_Form.Dispose()
            o_Form = Nothing
        End If
        Me.p_ClearCandidates()

        Return b_Result
    End Function

    ''' <summary>
    ''' Number of distinct markers the last run added to the map's groups.
    ''' </summary>
    Friend ReadOnly Property ImportedMarkers() As Integer
        Get
            Return Me.i__ImportedMarkers
        End Get
    End Property

    ''' <summary>
    ''' Number of marker occurrences the last run left on topics without a group to hold them.
    ''' </summary>
    Friend ReadOnly Property NonImportedMarkers() As Integer
        Get
            Return Me.i__NonImportedMarkers
        End Get
    End Property

    Friend Sub Destroy()
        Me.p_ClearCandidates()
    End Sub
#End Region

#Region "Internal Supporting Methods"
    Private Sub p_ClearCandidates()
        Me.o__Candidates = New List(Of structImportedMarker)
        Me.o__Occurrences = New List(Of Integer)
        Me.o__CandidateKeys = New Dictionary(Of String, Integer)
        Me.o__HeldKeys = New HashSet(Of String)
    End Sub

    ''' <summary>
    ''' Records the key of every marker that a group of the map holds. Text markers are keyed by
    ''' their label (case is ignored, as in clsMarkerGroup), colours by their ARGB value, and stock
    ''' icons by the icon whatever group holds them.
    ''' </summary>
    Private Sub p_ReadHeldMarkers(ByVal m_Document As Document)
        Dim m_Group As MapMarkerGroup
        Dim m_Marker As MapMarker

        For Each m_Group In m_Document.MapMarkerGroups
            For Each m_Marker In m_Group
                Try
                    Select Case m_Group.Type
                        Case MmMapMarkerGroupType.mmMapMarkerGroupTypeResource, _
                             MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel
                            Me.o__HeldKeys.Add(f_TextKey(m_Group.Type, m_Marker.Label))
                        Case MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor, _
                             MmMapMarkerGroupType.mmMapMarkerGroupTypeFontColor
                            Me.o__HeldKeys.Add(f_ValueKey(m_Group.Type, m_Marker.Color.Value))
                        Case Else
                            If m_Marker.Icon.Type = MmIconType.mmIconTypeStock Then
                                Me.o__HeldKeys.Add(f_ValueKey(MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon, _
                                                              CInt(m_Marker.Icon.StockIcon)))
                            End If
                    End Select
                Catch ex As Exception
                    ' A marker without the property asked for holds nothing of that kind.
                End Try
            Next
        Next
        m_Marker = Nothing
        m_Group = Nothing
    End Sub

    ''' <summary>
    ''' Walks every topic of the map and collects the markers no group holds. Legend topics are
    ''' left out, since they only show the markers of existing groups.
    ''' </summary>
    Private Sub p_FindOrphanMarkers(ByVal m_Document As Document)
        Dim m_Object As DocumentObject
        Dim m_Topic As Topic
        Dim o_Topic As clsTopicWrapper
        Dim s_Token As String
        Dim e_Icon As MmStockIcon

        For Each m_Object In m_Document.Range(MmRange.mmRangeAllTopics, True)
            m_Topic = TryCast(m_Object, Topic)
            If m_Topic Is Nothing Then Continue For
            If o_ActiveLegends IsNot Nothing Then
                If o_ActiveLegends.IsGroupLegend(m_Topic) OrElse _
                   o_ActiveLegends.MarkerLegendTypeAsString(m_Topic).Length > 0 Then Continue For
            End If

            o_Topic = New clsTopicWrapper(m_Topic, False)
            Try
                ' Resources and categories are comma lists; each entry is one marker.
                For Each s_Token In f_ResourceClean(o_Topic.Resources).Split(","c)
                    If s_Token.Trim.Length > 0 Then p_AddTextCandidate(MmMapMarkerGroupType.mmMapMarkerGroupTypeResource, s_Token.Trim)
                Next
                For Each s_Token In f_ResourceClean(o_Topic.Categories).Split(","c)
                    If s_Token.Trim.Length > 0 Then p_AddTextCandidate(MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel, s_Token.Trim)
                Next
            Catch ex As Exception
                ' A topic without a readable task has no resources or categories.
            End Try
            Try
                If o_Topic.HasFillColor Then p_AddColorCandidate(MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor, o_Topic.FillColorValue)
                If o_Topic.HasTextColor Then p_AddColorCandidate(MmMapMarkerGroupType.mmMapMarkerGroupTypeFontColor, o_Topic.TextColorValue)
            Catch ex As Exception
            End Try
            Try
                ' Stock icons can only be asked for one by one.
                If o_Topic.HasIcons Then
                    For Each e_Icon In [Enum].GetValues(GetType(MmStockIcon))
                        If e_Icon <> MmStockIcon.mmIconNone AndAlso o_Topic.ContainsStockIcon(e_Icon) Then
                            p_AddIconCandidate(e_Icon)
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try
            o_Topic.Destroy()
            o_Topic = Nothing
        Next
        m_Topic = Nothing
        m_Object = Nothing
    End Sub

    Private Sub p_AddTextCandidate(ByVal e_Type As MmMapMarkerGroupType, ByVal s_Text As String)
        Dim o_Marker As New structImportedMarker
        With o_Marker
            .s__MarkerName = s_Text
            .e__GroupType = e_Type
            .e__IconType = MmIconType.mmIconTypeStock
            .i__ARGBValue = 0
            .i__Value = 0
            .s__Value = s_Text
        End With
        p_AddCandidate(f_TextKey(e_Type, s_Text), o_Marker)
    End Sub

    Private Sub p_AddColorCandidate(ByVal e_Type As MmMapMarkerGroupType, ByVal i_ARGBValue As Integer)
        Dim o_Marker As New structImportedMarker
        With o_Marker
            .s__MarkerName = ""
            .e__GroupType = e_Type
            .e__IconType = MmIconType.mmIconTypeStock
            .i__ARGBValue = i_ARGBValue
            .i__Value = 0
            .s__Value = ""
        End With
        p_AddCandidate(f_ValueKey(e_Type, i_ARGBValue), o_Marker)
    End Sub

    Private Sub p_AddIconCandidate(ByVal e_Icon As MmStockIcon)
        Dim o_Marker As New structImportedMarker
        With o_Marker
            .s__MarkerName = ""
            .e__GroupType = MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon
            ' The form shows a system icon by its image name, the stock icon's name.
            .e__IconType = MmIconType.mmIconTypeSystemIcon
            .i__ARGBValue = 0
            .i__Value = CInt(e_Icon)
            .s__Value = e_Icon.ToString().Replace("mmStockIcon", "")
        End With
        p_AddCandidate(f_ValueKey(MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon, CInt(e_Icon)), o_Marker)
    End Sub

    ''' <summary>
    ''' A marker held by a group is ignored; a new orphan is added to the list, a known one only
    ''' counts one more topic.
    ''' </summary>
    Private Sub p_AddCandidate(ByVal s_Key As String, ByVal o_Marker As structImportedMarker)
        Dim i_Candidate As Integer
        If Me.o__HeldKeys.Contains(s_Key) Then Exit Sub
        If Me.o__CandidateKeys.TryGetValue(s_Key, i_Candidate) Then
            Me.o__Occurrences(i_Candidate) += 1
        Else
            Me.o__CandidateKeys.Add(s_Key, Me.o__Candidates.Count)
            Me.o__Candidates.Add(o_Marker)
            Me.o__Occurrences.Add(1)
        End If
    End Sub

    Private Shared Function f_TextKey(ByVal e_Type As MmMapMarkerGroupType, ByVal s_Text As String) As String
        Return CInt(e_Type).ToString & T_SigSep1 & s_Text.Trim.ToUpper
    End Function

    Private Shared Function f_ValueKey(ByVal e_Type As MmMapMarkerGroupType, ByVal i_Value As Integer) As String
        Return CInt(e_Type).ToString & T_SigSep1 & f_SignWithInteger(i_Value)
    End Function

    ''' <summary>
    ''' Adds the marker under s_Name to the first group of its type, creating that group (named
    ''' after its type, messages 86 to 90) when the map has none. A read-only group is opened for
    ''' the write and closed again. Returns False when the host refuses the marker.
    ''' </summary>
    Private Function f_AddMarker(ByVal m_Document As Document, ByVal o_Marker As structImportedMarker, ByVal s_Name As String) As Boolean
        Dim b_Result As Boolean = False
        Dim m_Group As MapMarkerGroup = Nothing
        Dim m_Each As MapMarkerGroup
        Dim b_WasReadOnly As Boolean = False

        Try
            For Each m_Each In m_Document.MapMarkerGroups
                If m_Each.Type = o_Marker.e__GroupType Then
                    m_Group = m_Each
                    Exit For
                End If
            Next
            m_Each = Nothing

            If m_Group Is Nothing Then
                m_Group = m_Document.MapMarkerGroups.AddMarkerGroup(f_GroupTypeName(o_Marker.e__GroupType), o_Marker.e__GroupType)
            End If

            b_WasReadOnly = m_Group.ReadOnly
            If b_WasReadOnly Then m_Group.ReadOnly = False

            Select Case o_Marker.e__GroupType
                Case MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor, _
                     MmMapMarkerGroupType.mmMapMarkerGroupTypeFontColor
                    m_Group.AddColorMarker(s_Name, o_Marker.i__ARGBValue)
                Case MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon
                    m_Group.AddIconMarker(s_Name, CType(o_Marker.i__Value, MmStockIcon))
                Case Else
                    m_Group.AddTextMarker(s_Name)
            End Select

            If b_WasReadOnly Then m_Group.ReadOnly = True
            b_Result = True

        Catch ex As Exception
            p_HandleError("In clsImportMarkers.f_AddMarker()", s_Name, ex)
            b_Result = False
        End Try
        m_Group = Nothing
        Return b_Result
    End Function

    Private Shared Function f_GroupTypeName(ByVal e_Type As MmMapMarkerGroupType) As String
        Dim i_Message As Integer
        Select Case e_Type
            Case MmMapMarkerGroupType.mmMapMarkerGroupTypeResource
                i_Message = 86
            Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel
                i_Message = 87
            Case MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor
                i_Message = 89
            Case MmMapMarkerGroupType.mmMapMarkerGroupTypeFontColor
                i_Message = 90
            Case Else
                i_Message = 88
        End Select
        Return f_GetMessage(i_Message)
    End Function
#End Region

End Class

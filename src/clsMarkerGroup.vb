' Wraps one marker group of a MindManager map: it keeps a growing array of clsMarker wrappers plus
' the group's type, mutual-exclusion flag and managed behaviour, all captured when it is built.
' For each topic, GetPhysicalMarkers and GetAutoMarkers add marker indexes to shared lists, using
' the slot given by this group's Index. SetExheritedMarkers then applies markers passed up from
' child topics according to the behaviour, calling f_ContinuePermission, which may prompt the
' user, before changing anything. IsEdited compares the live group with the construction-time
' snapshot, and Destroy releases the markers before the interop references.
Imports mm = Mindjet.MindManager.Interop
Imports mmg = Mindjet.MindManager.Interop

Friend Class clsMarkerGroup

#Region "Constants"

    Private Const T_ImageGroup As String = "Group_16_v3"
#End Region

#Region "Internal Fields"

    Private o__Map As clsMap

    Private o__MapMarkerSet As clsMapMarkerSet

    ''' <summary>
    ''' Live interop group; IsEdited re-reads it, so it must stay valid for the lifetime of this
    ''' wrapper.
    ''' </summary>
    Private m__Group As mmg.MapMarkerGroup

    ''' <summary>
    ''' Slot of this group in every clsIntLists passed in; each list method reads and writes only
    ''' o_X(i__Index).
    ''' </summary>
    Private i__Index As Integer = 0

    ''' <summary>
    ''' Name and marker count as they were at construction, kept so IsEdited can detect later
    ''' changes to the live group.
    ''' </summary>
    Private s__RawName As String = ""
    Private i__RawCount As Integer = 0

    Private s__CleanName As String = ""
    Private s__Signature As String = ""

    Private e__Type As mmg.MmMapMarkerGroupType
    Private s__TypeAsString As String = ""

    Private b__IsMutex As Boolean = False

    Private e__Behaviour As enumManagedBehaviour = enumManagedBehaviour.mgb_OrderForwards

    ''' <summary>
    ''' Number of used slots in o__Markers; the array is resized to exactly this length, so slot
    ''' i__Count does not exist until AddMarker creates it.
    ''' </summary>
    Private i__Count As Integer = 0
    Private o__Markers() As clsMarker

    ''' <summary>
    ''' Only ever switched on (see the HasAutoMarkers setter), never back off.
    ''' </summary>
    Private b__HasAutoMarkers As Boolean = False

    Private s__ImageKey As String = T_ImageGroup
#End Region

#Region "Friend Methods"

    ''' <summary>
    ''' Markers go first because each one was built with a reference to this group; the interop and
    ''' map references are cleared afterwards.
    ''' </summary>
    Friend Sub Destroy()
        Call p_DestroyMarkers()
        m__Group = Nothing
        o__MapMarkerSet = Nothing
        o__Map = Nothing
    End Sub

    Friend Sub New(ByVal o_Map As clsMap, ByVal o_MapMarkerSet As clsMapMarkerSet, ByVal m_Group As mmg.MapMarkerGroup,
            ByVal i_Index As Integer, ByVal e_Type As mmg.MmMapMarkerGroupType, ByVal b_IsMutex As Boolean, ByVal e_Behaviour As enumManagedBehaviour)
        o__Map = o_Map
        o__MapMarkerSet = o_MapMarkerSet
        m__Group = m_Group
        i__Index = i_Index
        s__RawName = m_Group.Name
        i__RawCount = m_Group.Count
        s__CleanName = f_CleanGroupName(s__RawName)
        e__Type = e_Type
        b__IsMutex = b_IsMutex
        e__Behaviour = e_Behaviour
        i__Count = 0
        o__Markers = Nothing

        ' Only single-icon and tag groups add their cleaned name to the signature. Any other group
        ' is identified by its type alone, so two groups of, say, fill-colour type get the same
        ' signature.
        Select Case e__Type
            Case mmg.MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon, mmg.MmMapMarkerGroupType.mmMapMarkerGroupTypeTag
                s__Signature = f_SignWithInteger(e_Type) + f_SignWithString(s__CleanName) + "/"
            Case Else
                s__Signature = f_SignWithInteger(e_Type) + "/"
        End Select
    End Sub
#End Region

#Region "Internal Properties"

    Friend ReadOnly Property MapMarkerSet() As clsMapMarkerSet
        Get
            Return o__MapMarkerSet
        End Get
    End Property

    Friend ReadOnly Property Index() As Integer
        Get
            Return i__Index
        End Get
    End Property

    Friend ReadOnly Property Count() As Integer
        Get
            Return i__Count
        End Get
    End Property

    ''' <summary>
    ''' Gives 0 for unmanaged groups. Otherwise it counts markers that are neither flagged catch-all
    ''' nor named with message 80, which is also the name given to colour markers created on the fly
    ''' in GetPhysicalMarkers, so those are left out too.
    ''' </summary>
    Friend ReadOnly Property ManagedCount() As Integer
        Get
            Dim i_Index As Integer
            Dim i_Count As Integer = 0
            Dim s_Catchall As String = f_GetMessage(80)
            If Not e__Behaviour = enumManagedBehaviour.mgb_Unmanaged Then
                For i_Index = 0 To i__Count - 1
                    With o__Markers(i_Index)
                        If Not .IsCatchall AndAlso .Name <> s_Catchall Then
                            i_Count += 1
                        End If
                    End With
                Next
            End If
            Return i_Count
        End Get
    End Property

    Friend ReadOnly Property IsMutex() As Boolean
        Get
            Return b__IsMutex
        End Get
    End Property

    ''' <summary>
    ''' Setting False does nothing. Setting True also marks the owning marker set, so one
    ''' auto-marker group is enough to flag the whole set.
    ''' </summary>
    Friend Property HasAutoMarkers() As Boolean
        Get
            Return b__HasAutoMarkers
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                b__HasAutoMarkers = True
                o__MapMarkerSet.HasAutoMarkers = True
            End If
        End Set
    End Property

    Friend ReadOnly Property HasImageKey() As Boolean
        Get
            Return s__ImageKey.Length > 0
        End Get
    End Property

    Friend ReadOnly Property ImageKey() As String
        Get
            Return s__ImageKey
        End Get
    End Property

    ''' <summary>
    ''' Grows the array by one slot per call. The new marker receives its own slot number as index,
    ''' and the value is returned before i__Count is incremented, so a group with 3 markers puts the
    ''' next one at slot 3 and then reports Count 4.
    ''' </summary>
    Friend Function AddMarker(ByVal m_Marker As mmg.MapMarker, Optional ByVal s_Name As String = "", Optional ByVal i_ARGBValue As Integer = -9999) As clsMarker
        ReDim Preserve o__Markers(0 To i__Count)
        o__Markers(i__Count) = New clsMarker(o__Map, i__Count, Me, m_Marker, s_Name, i_ARGBValue)
        AddMarker = o__Markers(i__Count)
        i__Count += 1
    End Function

    Friend ReadOnly Property Name() As String
        Get
            Return s__CleanName
        End Get
    End Property

    Friend ReadOnly Property Type() As mmg.MmMapMarkerGroupType
        Get
            Return e__Type
        End Get
    End Property

    ''' <summary>
    ''' Computed lazily on first read and cached; an empty cache means not yet computed, so an empty
    ''' message would be looked up again on every read.
    ''' </summary>
    Friend ReadOnly Property TypeAsString() As String
        Get
            If s__TypeAsString.Length = 0 Then
                Select Case e__Type
                    Case mmg.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPriority
                        s__TypeAsString = f_GetMessage(81)
                    Case mmg.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPercentage
                        s__TypeAsString = f_GetMessage(83)
                    Case mmg.MmMapMarkerGroupType.mmMapMarkerGroupTypeTag, mmg.MmMapMarkerGroupType.mmMapMarkerGroupTypeTextMarker
                        s__TypeAsString = f_GetMessage(85)
                    Case mmg.MmMapMarkerGroupType.mmMapMarkerGroupTypeResource
                        s__TypeAsString = f_GetMessage(86)
                    Case mmg.MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel
                        s__TypeAsString = f_GetMessage(87)
                    Case mmg.MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon, mmg.MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon
                        s__TypeAsString = f_GetMessage(88)
                    Case mmg.MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor
                        s__TypeAsString = f_GetMessage(89)
                    Case mmg.MmMapMarkerGroupType.mmMapMarkerGroupTypeFontColor
                        s__TypeAsString = f_GetMessage(90)
                    Case Else
                        s__TypeAsString = "Unknown"
                End Select
            End If
            Return s__TypeAsString
        End Get
    End Property

    Friend ReadOnly Property Signature() As String
        Get
            Return s__Signature
        End Get
    End Property

    Friend ReadOnly Property Behaviour() As enumManagedBehaviour
        Get
            Return e__Behaviour
        End Get
    End Property

    ''' <summary>
    ''' Checks are chained so that s_Reason always names the check currently being made: mutex flag
    ''' first, then marker count, then the behaviour recomputed from the live group. The first
    ''' mismatch leaves the result True with that reason.
    ''' </summary>
    Friend ReadOnly Property IsEdited() As Boolean
        Get
            Dim b_Result As Boolean = True
            Dim s_Reason As String = "No reason"
            Dim b_IsMutex As Boolean
            Try
                b_IsMutex = m__Group.MutuallyExclusive
                s_Reason = "Mutex flag changed"
                If b_IsMutex = b__IsMutex Then
                    s_Reason = "Number of markers changed"
                    If m__Group.Count = i__RawCount Then
                        ' Recomputes the behaviour the same way it would be derived for a fresh
                        ' wrapper and treats any difference from the stored e__Behaviour as an
                        ' edit.
                        b_Result = e__Behaviour <> _
                                f_ValidateGroupBehaviour(f_GroupBehaviourFromGroup(m__Group, o__Map.ManagedMarkerSet.HasCustomConfig),
                                        b_IsMutex, m__Group.Type)
                        s_Reason = "Group behaviour changed"
                    End If
                End If
            Catch ex As Exception
                ' A group that can no longer be read counts as edited, which makes the caller
                ' rebuild instead of using stale data.
                b_Result = True
                s_Reason = "Group no longer accessible"
                'Before, one instance of PM3 crashed on a personal tasks file and another did not.
                '' Don't understand why this happens, but do not do anything 
                '' if the group cannot be read at this point - this is most easile achieved by saying
                '' that the group has been editted, as the map bettre be.
            End Try
            ' Only edited results are traced; an unchanged group stays silent.
            If b_Result Then
                Call p_Trace(clsTracePane.enumTraceLevel.trl_Debug, _
                        f_Format("clsMarkerGroup(%1%).IsEdited: %2%, reason: %3%", Name, b_Result.ToString, s_Reason), True)
            End If
            Return b_Result
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing rather than throwing for any index outside 0 to Count-1, including
    ''' N_NoIndex.
    ''' </summary>
    Friend Default ReadOnly Property Marker(ByVal i_Index As Integer) As clsMarker
        Get
            If i_Index >= 0 And i_Index <= i__Count - 1 Then
                Return o__Markers(i_Index)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Friend ReadOnly Property Contains(ByVal i_Index As Integer) As Boolean
        Get
            ' N_NoIndex is rejected explicitly, before the range check.
            If i_Index = N_NoIndex Then
                Return False
            Else
                Return i_Index >= 0 And i_Index <= i__Count - 1
            End If
        End Get
    End Property
#End Region

#Region "Internal Supporting Methods"
    ''' <summary>
    ''' For resource, text-label, fill-colour and font-colour groups, when the marker set includes
    ''' orphans, markers come from the topic's own data. Unseen names or colours create new markers
    ''' on the fly, so Count can grow here. Legend topics get nothing from these groups. Every other
    ''' case falls through to each marker's own GetPhysicalMarker.
    ''' </summary>
    Friend Sub GetPhysicalMarkers(ByVal o_Topic As clsTopicWrapper, ByVal b_IsLegend As Boolean, ByVal o_PhysicalLists As clsIntLists)
        Dim i_Index As Integer
        Dim i_Marker As Integer
        Dim b_Handled As Boolean = False
        With o__MapMarkerSet
            If .IncludeOrphans(False) Then
                Select Case e__Type
                    Case mmg.MmMapMarkerGroupType.mmMapMarkerGroupTypeResource, mmg.MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel
                        b_Handled = True
                        If b_IsLegend Then Exit Sub
                        Dim s_Tokens As String
                        Dim s_String As String
                        Dim s_Token() As String
                        Dim i_Token As Integer
                        Try
                            ' Failure to read the topic's resources or categories is treated the
                            ' same as having none.
                            If Type = mmg.MmMapMarkerGroupType.mmMapMarkerGroupTypeResource Then
                                s_Tokens = o_Topic.Resources
                            Else
                                s_Tokens = o_Topic.Categories
                            End If
                        Catch
                            s_Tokens = ""
                        End Try
                        If s_Tokens.Trim.Length > 0 Then
                            ' Tokens are cleaned, then split on commas; empty tokens are skipped.
                            ' Matching against existing markers ignores case, so "Bob" and "BOB"
                            ' share one marker.
                            s_Token = f_ResourceClean(s_Tokens).Split(","c)
                            For i_Token = 0 To s_Token.Length - 1
                                s_String = s_Token(i_Token)
                                If s_String.Length > 0 Then
                                    i_Marker = N_NoIndex
                                    For i_Index = 0 To i__Count - 1
                                        If s_String.ToUpper = o__Markers(i_Index).FullName.ToUpper Then
                                            i_Marker = i_Index
                                            Exit For
                                        End If
                                    Next
                                    If i_Marker = N_NoIndex Then
                                        'New marker for non-marker Resource Name/Category Name...
                                        i_Marker = AddMarker(Nothing, s_String).Index
                                    End If
                                    ' The group's slot in the shared lists receives the index,
                                    ' whether the marker already existed or was created just
                                    ' above.
                                    Call o_PhysicalLists(i__Index).Add(i_Marker)
                                End If
                            Next
                        End If
                    Case mmg.MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor
                        b_Handled = True
                        If b_IsLegend Then Exit Sub
                        If o_Topic.HasFillColor Then
                            i_Marker = N_NoIndex
                            For i_Index = 0 To i__Count - 1
                                ' Picks the first marker whose colour matches the topic's fill.
                                ' Otherwise it creates a marker named with message 80 carrying
                                ' that colour, so later topics with the same colour reuse it.
                                If o__Markers(i_Index).HasColor(o_Topic.FillColorValue) Then
                                    i_Marker = i_Index
                                    Exit For
                                End If
                            Next
                            If i_Marker = N_NoIndex Then
                                i_Marker = AddMarker(Nothing, f_GetMessage(80), o_Topic.FillColorValue).Index
                            End If
                            Call o_PhysicalLists(i__Index).Add(i_Marker)
                        End If

                    Case mmg.MmMapMarkerGroupType.mmMapMarkerGroupTypeFontColor
                        b_Handled = True
                        If b_IsLegend Then Exit Sub
                        If o_Topic.HasTextColor Then
                            i_Marker = N_NoIndex
                            For i_Index = 0 To i__Count - 1
                                If o__Markers(i_Index).HasColor(o_Topic.TextColorValue) Then
                                    i_Marker = i_Index
                                    Exit For
                                End If
                            Next
                            If i_Marker = N_NoIndex Then
                                i_Marker = AddMarker(Nothing, f_GetMessage(80), o_Topic.TextColorValue).Index
                            End If
                            Call o_PhysicalLists(i__Index).Add(i_Marker)
                        End If

                End Select
            End If
        End With
        ' Markers are asked in array order. Unmanaged groups record nothing, and a mutex group
        ' stops after its first hit, so at most one index per topic is added for it.
        If Not b_Handled Then
            For i_Index = 0 To i__Count - 1
                i_Marker = o__Markers(i_Index).GetPhysicalMarker(o_Topic, b_IsLegend)
                If i_Marker <> N_NoIndex AndAlso e__Behaviour <> enumManagedBehaviour.mgb_Unmanaged Then
                    Call o_PhysicalLists(i__Index).Add(i_Marker)
                    If b__IsMutex Then Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Unmanaged groups add nothing. Reverse order walks from the last marker down, so for a mutex
    ''' group the highest-indexed matching auto marker wins instead of the lowest.
    ''' </summary>
    Friend Sub GetAutoMarkers(ByVal o_Topic As clsTopicWrapper, ByVal o_AutoLists As clsIntLists)
        Dim i_Index As Integer
        Dim i_Start As Integer
        Dim i_Marker As Integer
        Dim i_Finish As Integer
        Dim i_Increment As Integer
        If Not e__Behaviour = enumManagedBehaviour.mgb_Unmanaged Then
            If e__Behaviour = enumManagedBehaviour.mgb_OrderReverse Then
                'Going backwards through the markers
                i_Start = i__Count - 1
                i_Finish = 0
                i_Increment = -1
            Else
                'Going forwards through the markers.
                i_Start = 0
                i_Finish = i__Count - 1
                i_Increment = 1
            End If

            ' With no markers the loop runs zero times in either direction: forwards is 0 To -1
            ' step 1, and reverse is -1 To 0 step -1.
            For i_Index = i_Start To i_Finish Step i_Increment
                With o__Markers(i_Index)
                    If Not .AutoMarkerType = clsMarker.enumAutoMarkerType.amt_None Then
                        i_Marker = o__Markers(i_Index).GetAutoMarker(o_Topic)
                        If i_Marker <> N_NoIndex Then
                            'Add the marker index to the autos list of the group...
                            Call o_AutoLists(i__Index).Add(i_Marker)
                            'If mutually exclusive, and more then one marker...
                            If b__IsMutex Then Exit For
                        End If
                    End If
                End With
            Next
        End If
    End Sub

    ''' <summary>
    ''' Applies markers gathered from child topics (o_Exherited) to o_Topic for this group's slot.
    ''' It returns False once e_Continue has become exb_False, which happens when the user cancels,
    ''' so the caller can stop processing further groups.
    ''' </summary>
    Friend Function SetExheritedMarkers(ByRef e_Continue As enumExtendedBoolean, ByVal o_Topic As clsTopicWrapper,
            ByVal o_SigList As clsSignatureList, ByRef o_LocalLists As clsIntLists, ByRef o_Exherited As clsIntLists,
            ByVal b_IsPrimaryTopic As Boolean) As Boolean
        Dim i_ExherIndex As Integer
        Dim i_Index As Integer
        Dim i_Value As Integer
        Dim d_Value As Double
        Select Case e__Behaviour
            Case enumManagedBehaviour.mgb_HotListOnly
                ' Hot-list groups act only on the primary topic. They apply every exherited marker
                ' without asking f_ContinuePermission and sign each one into o_SigList.
                If b_IsPrimaryTopic Then
                    'Apply sync-set markers from child topics to the primary topic too.
                    'Constrained by the logic that a group cannot show a hot-listed
                    'marker AND a marker common to the set.
                    For i_ExherIndex = 0 To o_Exherited(i__Index).Count - 1
                        i_Index = o_Exherited(i__Index)(i_ExherIndex)
                        If Not o_LocalLists(i__Index).Contains(i_Index) Then
                            'Marker is in EITHER current OR exherited list.
                            Call o__Markers(i_Index).SetMarker(o_Topic, True)
                        End If
                        Call o__Markers(i_Index).Sign(o_SigList, b_IsPrimaryTopic)
                    Next
                End If

            Case enumManagedBehaviour.mgb_Averaging
                'Percent-Complete
                Select Case e__Type
                    Case mmg.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPercentage
                        ' Only percentage groups average, and only when at least one child value
                        ' exists. The mean of the children's percent values is mapped back to a
                        ' marker index.
                        If o_Exherited(i__Index).Count > 0 Then
                            d_Value = 0
                            For i_ExherIndex = 0 To o_Exherited(i__Index).Count - 1
                                d_Value += f_IndexToPercentCompleteValue(o_Exherited(i__Index)(i_ExherIndex))
                            Next
                            d_Value /= o_Exherited(i__Index).Count
                            ' An exact mean equal to the first or last table value means every
                            ' child agrees on that end, so it is used as it is. Any other mean is
                            ' rounded; Math.Round uses banker's rounding, so 2.5 becomes 2. If
                            ' that rounded value lands on either end it is moved one step inward,
                            ' so mixed children never show the first or last marker.
                            If d_Value = i_PercentCompleteValues(0) Or d_Value = i_PercentCompleteValues(UBound(i_PercentCompleteValues)) Then
                                'Don't average zero to 100% - they don't average, they conflict.
                                i_Index = f_PercentCompleteValueToIndex(CInt(d_Value))
                            Else
                                i_Value = CInt(Math.Round(d_Value))
                                If i_Value = i_PercentCompleteValues(0) Then
                                    i_Value = i_PercentCompleteValues(1)
                                ElseIf i_Value = i_PercentCompleteValues(UBound(i_PercentCompleteValues)) Then
                                    i_Value = i_PercentCompleteValues(UBound(i_PercentCompleteValues) - 1)
                                End If
                                i_Index = f_PercentCompleteValueToIndex(i_Value)
                            End If
                            If f_ContinuePermission(e_Continue, o_Topic.Topic, o_SigList, o_LocalLists, i_Index) Then
                                ' When the map hides completed tasks, the task-complete marker is
                                ' never applied; any other marker still goes through the
                                ' local-list check and signing.
                                If Not o__Markers(i_Index).IsTaskCompleteMarker Or Not o__MapMarkerSet.Map.HideCompletedTasks Then
                                    If Not o_LocalLists(i__Index).Contains(i_Index) Then
                                        o__Markers(i_Index).SetMarker(o_Topic, True)
                                    End If
                                    o__Markers(i_Index).Sign(o_SigList, b_IsPrimaryTopic)
                                End If
                            End If
                        End If
                End Select

            Case enumManagedBehaviour.mgb_Combining
                ' Applies every exherited marker in list order. Each one must pass
                ' f_ContinuePermission, and the first refusal stops the whole loop, so later
                ' markers in the list are skipped as well.
                For i_ExherIndex = 0 To o_Exherited(i__Index).Count - 1
                    i_Index = o_Exherited(i__Index)(i_ExherIndex)
                    'Below: Don't apply hidden task-completion pseudo-marker...
                    If Not o__Markers(i_Index).IsTaskCompleteMarker Or Not o__MapMarkerSet.Map.HideCompletedTasks Then
                        If Not f_ContinuePermission(e_Continue, o_Topic.Topic, o_SigList, o_LocalLists, i_Index) Then Exit For
                        If Not o_LocalLists(i__Index).Contains(i_Index) Then
                            'Marker is in EITHER current OR exherited list.
                            Call o__Markers(i_Index).SetMarker(o_Topic, True)
                        End If
                        Call o__Markers(i_Index).Sign(o_SigList, b_IsPrimaryTopic)
                    End If
                Next

            ' Ordered groups apply only the first exherited entry; the rest of the list is
            ' ignored.
            Case enumManagedBehaviour.mgb_OrderForwards, enumManagedBehaviour.mgb_OrderReverse
                If o_Exherited(i__Index).Count > 0 Then
                    i_Index = o_Exherited(i__Index)(0)
                    'Below: Don't apply hidden task completion pseudo-marker...
                    If Not o__Markers(i_Index).IsTaskCompleteMarker Or Not o__MapMarkerSet.Map.HideCompletedTasks Then
                        'Only process if marker is NOT hidden task complete marker...
                        If f_ContinuePermission(e_Continue, o_Topic.Topic, o_SigList, o_LocalLists, i_Index) Then
                            If Not o_LocalLists(i__Index).Contains(i_Index) Then
                                'Marker is in EITHER current OR exherited list.
                                Call o__Markers(i_Index).SetMarker(o_Topic, True)
                            End If
                            Call o__Markers(i_Index).Sign(o_SigList, b_IsPrimaryTopic)
                        End If
                    End If
                End If
        End Select
        Return e_Continue <> enumExtendedBoolean.exb_False
    End Function

    ''' <summary>
    ''' Decides whether one marker may be applied. For a mutex group the local list must hold
    ''' exactly one entry, and that entry replaces the requested index (a local copy, since it is
    ''' ByVal). An empty list refuses; more than one entry is traced as an error and the requested
    ''' index is kept. The marker must then be in the local list and its signature not yet in
    ''' o_SigList.
    ''' </summary>
    Private Function f_ContinuePermission(ByRef e_Continue As enumExtendedBoolean, ByVal m_Topic As mm.Topic,
            ByVal o_SigList As clsSignatureList, ByRef o_Current As clsIntLists, ByVal i_MarkerIndex As Integer) As Boolean
        Dim b_Result As Boolean = True
        If b__IsMutex Then
            If o_Current(i__Index).IsEmpty Then
                b_Result = False
            ElseIf o_Current(i__Index).Count = 1 Then
                i_MarkerIndex = o_Current(i__Index)(0)
            Else
                Call p_Trace(clsTracePane.enumTraceLevel.trl_ERROR, "Mutex group with more than one marker in it detected")
            End If
        End If
        If b_Result Then
            ' Uses And rather than AndAlso, so ContainsMarker is also evaluated when the list
            ' check fails.
            b_Result = o_Current(i__Index).Contains(i_MarkerIndex) And Not o_SigList.ContainsMarker(o__Markers(i_MarkerIndex).Signature(True), False, True)
        End If
        If b_Result Then
            'Previously, this test was present in all instances - cancelling a sync-set on a stray tag.
            ' This has ben changed to the user prompt only, and has resulted in a rise in edge condition failures.
            ' Fortunately the failures are so obvious that it will not be difficult to isolate and track them.
            'NOTE: If compliations vanish, but are never properly fixed, then the failures may be these corrupt
            ''markers with incorrect group membership, which compile INTO the group properly, but then the group
            ''compiles INTO the marker set properly, but in a apparently mismatched way.
            If e_Continue = enumExtendedBoolean.exb_Neither Then
                If o_Options.WarnBeforeOverwrite Then
                    Select Case f_ContinuePrompt(m_Topic, i_MarkerIndex)
                        Case Windows.Forms.DialogResult.Cancel
                            e_Continue = enumExtendedBoolean.exb_False
                        Case Windows.Forms.DialogResult.Yes
                            e_Continue = enumExtendedBoolean.exb_True
                    End Select
                Else
                    e_Continue = enumExtendedBoolean.exb_True
                End If
            End If
            ' Once permission stands, the entry holding i_MarkerIndex in the current list is set
            ' to -9999, the same "no marker" value used throughout this class.
            If e_Continue <> enumExtendedBoolean.exb_False Then
                ' Clearing the entry is what makes the caller's following Contains test fail for a
                ' non-mutex marker, so SetMarker then runs for it.
                For i_Entry As Integer = 0 To o_Current(i__Index).Count - 1
                    If o_Current(i__Index)(i_Entry) = i_MarkerIndex Then o_Current(i__Index)(i_Entry) = N_NoIndex
                Next
            End If
        End If
        ' The result depends only on e_Continue. When the list checks above fail, no prompt or
        ' clearing happens and the earlier decision is returned unchanged.
        Return e_Continue <> enumExtendedBoolean.exb_False
    End Function

    ''' <summary>
    ''' If the topic cannot be scrolled into view, nothing is shown and the function returns the
    ''' default DialogResult, which is neither Cancel nor Yes. The progress form is hidden only if
    ''' it was visible, and shown again afterwards, so the modal dialog is not covered.
    ''' </summary>
    Private Function f_ContinuePrompt(ByVal m_Topic As mm.Topic, ByVal i_MarkerIndex As Integer) As System.Windows.Forms.DialogResult
        Dim b_Visible As Boolean = o_frmProgress.Visible
        If f_ScrollToTopic(m_Topic, True) Then
            o_frmOverwrite.HeaderText = f_GetMessage(401, TypeAsString)
            o_frmOverwrite.BodyText = f_GetMessage(402, s__CleanName, TypeAsString,
                o__Markers(i_MarkerIndex).Name, f_CleanTopicText(m_Topic.Text))
            If b_Visible Then o_frmProgress.Hide()
            f_ContinuePrompt = o_frmOverwrite.ShowDialog
            If b_Visible Then o_frmProgress.Show()
        End If
    End Function

    ''' <summary>
    ''' Returns the first marker whose signature matches through the ByRef argument. It is set to
    ''' Nothing first, so a miss never leaves an earlier value in the caller's variable.
    ''' </summary>
    Friend Function FindMarker(ByVal s_Signature As String, ByRef o_Marker As clsMarker) As Boolean
        Dim i_Index As Integer
        o_Marker = Nothing
        For i_Index = 0 To i__Count - 1
            If o__Markers(i_Index).HasSignatureOf(s_Signature) Then
                o_Marker = o__Markers(i_Index)
                Exit For
            End If
        Next
        Return Not o_Marker Is Nothing
    End Function

    Private Sub p_DestroyMarkers()
        Dim i_Index As Integer
        For i_Index = 0 To i__Count - 1
            Call o__Markers(i_Index).Destroy()
            o__Markers(i_Index) = Nothing
        Next
    End Sub
#End Region

#Region "Debugging Support"

    ''' <summary>
    ''' Each marker's dump is prefixed with this prefix plus "/M" and its slot, for example "G2/M0",
    ''' and is included only when b_Extended is set; otherwise just the count is shown.
    ''' </summary>
    Friend Function Dump(ByVal s_Prefix As String, ByVal b_Extended As Boolean) As String
        Dim s_Template As String = "  Type=%1% Name=<%2%> Mutex=%3% Behaviour=%4% Signature=<%5%> ImageKey=<%6%> %7% Marker(s)%8%"
        Dim i_Index As Integer
        Dim s_Markers As String = ""
        If b_Extended Then
            For i_Index = 0 To i__Count - 1
                s_Markers += f_Format("%n%%1%", o__Markers(i_Index).Dump(s_Prefix + "/M" + i_Index.ToString, b_Extended))
            Next
        End If
        Return s_Prefix + f_Format(s_Template, _
            f_Quote(e__Type.ToString, "mmMapMarkerGroupType"), s__CleanName, b__IsMutex.ToString, e__Behaviour.ToString, _
            s__Signature, s__ImageKey, i__Count.ToString, s_Markers)
    End Function
#End Region

End Class

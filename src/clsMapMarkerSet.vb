Imports Mindjet.MindManager.Interop

Friend Class clsMapMarkerSet
    ''' <summary>
    ''' Every step starts at swp_Pending. swp_Changed follows a topic update. swp_Finished and
    ''' swp_Aborted end the transaction loop.
    ''' </summary>
    Friend Enum enumStepwiseProgress
        swp_Idle        ' No step process active 
        swp_Finished    ' Finished all steps
        swp_Aborted     ' Aborted before finishing
        swp_Pending     ' Will enter first step next time
        swp_Changed     ' Made changes to map
    End Enum

    ''' <summary>
    ''' Only swc_Abort stops a run from outside. The two ToFinish values run the remaining steps
    ''' inside one transaction.
    ''' </summary>
    Friend Enum enumStepwiseControl
        swc_Abort               ' Abort
        swc_Restart             ' Flush the set process
        swc_RestartToFinish     ' Flush before the next step
        swc_Continue            ' Next step
        swc_ContinueToFinish    ' Conclude in the background
    End Enum

    ' Definitions for stepwise processing of a marker set
    Friend Enum enumSetMarkerStep
        sms_1_None
        sms_1_StartTree
        sms_1_StartTopic
        sms_1_FinishTopic
        sms_1_UpdateHotList
        sms_2_CheckMainTopics
        sms_2_ProcMainTopics
        sms_2_CheckFloatingTopics
        sms_2_ProcFloatingTopics
        sms_2_CheckRelationships
        sms_2_CheckRelationshipCallouts
        sms_2_ProcRelationshipCallouts
        sms_2_FinishTopic
        sms_3_CheckFloatingTopics
        sms_3_ProcFloatingTopics
        sms_3_CheckRelationships
        sms_3_CheckRelationshipCallouts
        sms_3_ProcRelationshipCallouts
        sms_3_CheckCalloutTopics
        sms_3_ProcCalloutTopics
        sms_3_CheckSummaryTopic
        sms_3_CheckSubtopics
        sms_3_ProcSubtopics
        sms_3_UpdateTopic
        sms_3_FinishTopic
    End Enum

    Private o__Map As clsMap                                                                        ' Map details
    Private b__RollupCT As enumExtendedBoolean = enumExtendedBoolean.exb_Neither                    ' Rollup ct icons on parent topics
    Private b__IncludeFiltered As enumExtendedBoolean = enumExtendedBoolean.exb_Neither             ' Include filtered topics
    Private b__IncludeOrphans As enumExtendedBoolean = enumExtendedBoolean.exb_Neither              ' Include orphans
    Private b__IgnoreLegends As enumExtendedBoolean = enumExtendedBoolean.exb_Neither               ' Ignore marker legends
    Private b__HasDefaultConfig As enumExtendedBoolean = enumExtendedBoolean.exb_Neither            ' Has default configuration
    Private b__HasCustomConfig As enumExtendedBoolean = enumExtendedBoolean.exb_Neither             ' Has custom configuration
    Private b__HasAutoMarkers As Boolean = False                                                    ' Has auto markers
    Private i__Groups As Integer = 0                                                                ' Group count
    Private o__Groups() As clsMarkerGroup                                                           ' Marker groups
    Private i__GroupPointer As Integer = 0                                                          ' Which group is next (used for IsEdited)
    Private o__TaskCompleteMarker As clsMarker = Nothing                                            ' Read copy of the Task Complete Smiley
    Private e__UpdateProgress As enumStepwiseProgress = enumStepwiseProgress.swp_Idle               ' Progress pointer
    Private o__SetStack As clsSetStack = Nothing                                                    ' Stores the states of all calls and the current point we are
    Private b__UpdateActiveLegends As Boolean = False                                               ' Force update of all group legends
    ''' <summary>
    ''' exb_Neither means not yet decided. exb_False stops all further topic updates in the run.
    ''' </summary>
    Private e_Continue As enumExtendedBoolean = enumExtendedBoolean.exb_Neither                     ' Stop all processing when the user cancels through the Progress form

    '
    ' Transactions
    '
    Private WithEvents m_UpdateTransaction As Transaction = Nothing         ' Marker change transaction
    Private WithEvents m_RemovalTransaction As Transaction = Nothing        ' Marker removal transaction
    Private WithEvents m_GroupLegendsTransaction As Transaction = Nothing   ' Update group legends transaction

    ''' <summary>
    ''' The step process is stopped before the groups are destroyed. Clearing the WithEvents
    ''' transactions also detaches their Fire handlers.
    ''' </summary>
    Friend Sub Destroy()
        p_AbortStepProcess()
        If Not o__SetStack Is Nothing Then
            o__SetStack.Destroy()
            o__SetStack = Nothing
        End If
        p_DestroyGroups()
        m_UpdateTransaction = Nothing
        m_RemovalTransaction = Nothing
        m_GroupLegendsTransaction = Nothing
        o__Map = Nothing
        o__TaskCompleteMarker = Nothing
    End Sub

    Friend Sub New(ByVal o_Map As clsMap)
        o__Map = o_Map
        o__Groups = Nothing
        i__Groups = 0
        o__SetStack = New clsSetStack()
    End Sub

    Friend ReadOnly Property Map() As clsMap
        Get
            Return o__Map
        End Get
    End Property

    Friend ReadOnly Property Count() As Integer
        Get
            Return i__Groups
        End Get
    End Property

    Friend ReadOnly Property ManagedCount() As Integer
        ' Get the number of managed marker groups
        Get
            Dim i_Result As Integer = 0
            Dim i_Group As Integer
            For i_Group = 0 To i__Groups - 1
                i_Result += o__Groups(i_Group).ManagedCount
            Next
            Return i_Result
        End Get
    End Property

    ''' <summary>
    ''' True when either a default or a custom configuration applies. The setter ignores its value:
    ''' any assignment clears every cached setting, so the next read goes back to the document and
    ''' options.
    ''' </summary>
    Friend Property HasConfiguration() As Boolean
        Get
            Dim b_Result As Boolean = True

            ' Easy; if there is no default and there is no custom, then there is no configuration
            If Not HasCustomConfig AndAlso Not HasDefaultConfig Then
                b_Result = False
            End If
            Return b_Result
        End Get
        Set(value As Boolean)
            ' Reset everything
            b__HasCustomConfig = enumExtendedBoolean.exb_Neither
            b__HasDefaultConfig = enumExtendedBoolean.exb_Neither
            b__RollupCT = enumExtendedBoolean.exb_Neither
            b__IncludeFiltered = enumExtendedBoolean.exb_Neither
            b__IncludeOrphans = enumExtendedBoolean.exb_Neither
            b__IgnoreLegends = enumExtendedBoolean.exb_Neither
        End Set
    End Property

    ''' <summary>
    ''' A stored document flag wins. Otherwise each setting is read straight from the document with
    ''' b_ReadCustomConfig = True, which bypasses the cached getters; those call HasCustomConfig
    ''' themselves and would recurse. Only a True result is written back, so a False result is
    ''' recomputed after every reset.
    ''' </summary>
    Friend Property HasCustomConfig() As Boolean
        ' Non-default configuration; either a group is managed, RollupCT, IncludeFiltered, IncludeOrphans
        ' or IgnoreLegends differs from its default
        Get
            Dim m_MarkerGroup As Mindjet.MindManager.Interop.MapMarkerGroup
            If b__HasCustomConfig = enumExtendedBoolean.exb_Neither Then
                ' Read the configuration if not set
                If f_ReadDocSetting(o__Map.Document, "HasCustomConfig", False) Then
                    b__HasCustomConfig = enumExtendedBoolean.exb_True
                Else
                    ' Not set; check the custom settings
                    b__HasCustomConfig = enumExtendedBoolean.exb_False
                    If Me.RollupCT(True) <> B_DefRollupCT Then
                        b__HasCustomConfig = enumExtendedBoolean.exb_True
                    ElseIf Me.IncludeFiltered(True) <> B_DefIncludeFiltered Then
                        b__HasCustomConfig = enumExtendedBoolean.exb_True
                    ElseIf Me.IncludeOrphans(True) <> B_DefIncludeOrphans Then
                        b__HasCustomConfig = enumExtendedBoolean.exb_True
                    ElseIf Me.IgnoreLegends(True) <> B_DefIgnoreLegends Then
                        b__HasCustomConfig = enumExtendedBoolean.exb_True
                    Else
                        ' Check the marker groups - something other than unmanaged is a "custom" setting
                        For Each m_MarkerGroup In o__Map.Document.MapMarkerGroups
                            ' A group counts as custom when its validated behaviour, read from the
                            ' group's custom settings, is anything but unmanaged.
                            If f_ValidateGroupBehaviour(f_GroupBehaviourFromGroup(m_MarkerGroup, True), _
                                                        m_MarkerGroup.MutuallyExclusive, _
                                                        m_MarkerGroup.Type) <> enumManagedBehaviour.mgb_Unmanaged Then
                                b__HasCustomConfig = enumExtendedBoolean.exb_True
                                Exit For
                            End If
                        Next
                        m_MarkerGroup = Nothing
                    End If

                    ' Write back
                    If b__HasCustomConfig = enumExtendedBoolean.exb_True Then p_WriteDocSetting(o__Map.Document, "HasCustomConfig", True, B_DefHasCustomConfig)
                End If
            End If
            HasCustomConfig = f_ExboolToBool(b__HasCustomConfig)
        End Get
        Set(value As Boolean)
            ' Store
            b__HasCustomConfig = f_BoolToExbool(value)
            p_WriteDocSetting(o__Map.Document, "HasCustomConfig", value, B_DefHasCustomConfig)
        End Set
    End Property

    ''' <summary>
    ''' Cached from the DEFCON behaviours on first read. The setter only overrides the cache.
    ''' </summary>
    Friend Property HasDefaultConfig() As Boolean
        ' Default configuration active on the map (ie the map has no custom configurations, but has the default behaviours applied)
        Get
            If b__HasDefaultConfig = enumExtendedBoolean.exb_Neither Then
                ' See if DEFCON applies to this map
                b__HasDefaultConfig = f_BoolToExbool(o_Options.DefconBehaviours.AppliesToMap(o__Map.Document))
            End If
            HasDefaultConfig = f_ExboolToBool(b__HasDefaultConfig)
        End Get
        Set(value As Boolean)
            ' This is a flag setting that is set by the Options class. Do not store.
            b__HasDefaultConfig = f_BoolToExbool(value)
        End Set
    End Property

    ''' <summary>
    ''' Round robin: each call checks one group and moves the pointer on. With 3 groups and only
    ''' group 2 edited, a fresh pointer gives False, False, True. Callers must poll at least Count
    ''' times to cover every group.
    ''' </summary>
    Friend ReadOnly Property IsEdited() As Boolean
        ' Has anything been edited?
        Get
            Dim b_Result As Boolean
            b_Result = False

            ' Uses a next group pointer that automatically goes to the next group on every call
            If i__GroupPointer < 0 Or i__GroupPointer >= i__Groups Then i__GroupPointer = 0
            If i__GroupPointer < i__Groups Then
                b_Result = o__Groups(i__GroupPointer).IsEdited
                i__GroupPointer += 1
            End If
            Return b_Result
        End Get
    End Property

    Friend Property HasAutoMarkers() As Boolean
        ' Has groups with auto markers
        Get
            Return b__HasAutoMarkers
        End Get
        Set(value As Boolean)
            b__HasAutoMarkers = value
        End Set
    End Property

    Friend Property TaskCompleteMarker() As clsMarker
        ' Return the task complete marker
        Get
            Return o__TaskCompleteMarker
        End Get
        Set(ByVal o_TaskCompleteMarker As clsMarker)
            o__TaskCompleteMarker = o_TaskCompleteMarker
        End Set
    End Property

    ''' <summary>
    ''' Default indexer. An index outside 0 to Count - 1 returns Nothing instead of throwing.
    ''' </summary>
    Default Friend ReadOnly Property Group(ByVal i_Index As Integer) As clsMarkerGroup
        Get
            If i_Index >= 0 And i_Index <= i__Groups - 1 Then
                Return o__Groups(i_Index)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' With b_ReadCustomConfig, the raw document value is returned and the cache is left alone.
    ''' Otherwise the document value is used when the map has a custom configuration and the DEFCON
    ''' option when not. That result is cached until HasConfiguration is assigned.
    ''' </summary>
    Friend Property RollupCT(Optional ByVal b_ReadCustomConfig As Boolean = False) As Boolean
        Get
            Dim b_Result As Boolean
            If b_ReadCustomConfig Then
                b_Result = f_ReadDocSetting(o__Map.Document, "RollupCT", B_DefRollupCT)
            Else
                If b__RollupCT = enumExtendedBoolean.exb_Neither Then
                    b__RollupCT = enumExtendedBoolean.exb_False
                    If Me.HasCustomConfig Then
                        If f_ReadDocSetting(o__Map.Document, "RollupCT", B_DefRollupCT) = True Then b__RollupCT = enumExtendedBoolean.exb_True
                    Else
                        ' Check the default
                        If o_Options.DefconRollupCT Then b__RollupCT = enumExtendedBoolean.exb_True
                    End If
                End If
                b_Result = f_ExboolToBool(b__RollupCT)
            End If
            Return b_Result
        End Get

        Set(ByVal b_RollupCT As Boolean)
            ' Store as needed
            If b__RollupCT <> f_BoolToExbool(b_RollupCT) Then
                b__RollupCT = f_BoolToExbool(b_RollupCT)
                p_WriteDocSetting(o__Map.Document, "RollupCT", b_RollupCT, B_DefRollupCT)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Resolved and cached the same way as RollupCT.
    ''' </summary>
    Friend Property IncludeFiltered(Optional ByVal b_ReadCustomConfig As Boolean = False) As Boolean
        Get
            Dim b_Result As Boolean
            If b_ReadCustomConfig Then
                b_Result = f_ReadDocSetting(o__Map.Document, "IncludeFiltered", B_DefIncludeFiltered)
            Else
                If b__IncludeFiltered = enumExtendedBoolean.exb_Neither Then
                    b__IncludeFiltered = enumExtendedBoolean.exb_False
                    If b_ReadCustomConfig Or Me.HasCustomConfig Then
                        If f_ReadDocSetting(o__Map.Document, "IncludeFiltered", B_DefIncludeFiltered) = True Then b__IncludeFiltered = enumExtendedBoolean.exb_True
                    Else
                        ' Check the default
                        If o_Options.DefconIncludeFiltered Then b__IncludeFiltered = enumExtendedBoolean.exb_True
                    End If
                End If
                b_Result = f_ExboolToBool(b__IncludeFiltered)
            End If
            Return b_Result
        End Get

        Set(ByVal b_IncludeFiltered As Boolean)
            ' Store as needed
            If b__IncludeFiltered <> f_BoolToExbool(b_IncludeFiltered) Then
                b__IncludeFiltered = f_BoolToExbool(b_IncludeFiltered)
                p_WriteDocSetting(o__Map.Document, "IncludeFiltered", b_IncludeFiltered, B_DefIncludeFiltered)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Resolved and cached the same way as RollupCT.
    ''' </summary>
    Friend Property IncludeOrphans(Optional ByVal b_ReadCustomConfig As Boolean = False) As Boolean
        ' Use orphan markers!
        Get
            Dim b_Result As Boolean
            If b_ReadCustomConfig Then
                b_Result = f_ReadDocSetting(o__Map.Document, "IncludeOrphans", B_DefIncludeOrphans)
            Else
                If b__IncludeOrphans = enumExtendedBoolean.exb_Neither Then
                    b__IncludeOrphans = enumExtendedBoolean.exb_False
                    If b_ReadCustomConfig Or Me.HasCustomConfig Then
                        If f_ReadDocSetting(o__Map.Document, "IncludeOrphans", B_DefIncludeOrphans) = True Then _
                                                b__IncludeOrphans = enumExtendedBoolean.exb_True
                    Else
                        ' Check the default
                        If o_Options.DefconIncludeOrphans Then b__IncludeOrphans = enumExtendedBoolean.exb_True
                    End If
                End If
                b_Result = f_ExboolToBool(b__IncludeOrphans)
            End If
            Return b_Result
        End Get

        Set(ByVal b_IncludeOrphans As Boolean)
            ' Store as needed
            If b__IncludeOrphans <> f_BoolToExbool(b_IncludeOrphans) Then
                b__IncludeOrphans = f_BoolToExbool(b_IncludeOrphans)
                p_WriteDocSetting(o__Map.Document, "IncludeOrphans", b_IncludeOrphans, B_DefIncludeOrphans)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Resolved and cached the same way as RollupCT.
    ''' </summary>
    Friend Property IgnoreLegends(Optional ByVal b_ReadCustomConfig As Boolean = False) As Boolean
        Get
            Dim b_Result As Boolean
            If b_ReadCustomConfig Then
                b_Result = f_ReadDocSetting(o__Map.Document, "IgnoreLegends", B_DefIgnoreLegends)
            Else
                If b__IgnoreLegends = enumExtendedBoolean.exb_Neither Then
                    b__IgnoreLegends = enumExtendedBoolean.exb_False
                    If b_ReadCustomConfig Or Me.HasCustomConfig Then
                        If f_ReadDocSetting(o__Map.Document, "IgnoreLegends", B_DefIgnoreLegends) = True Then b__IgnoreLegends = enumExtendedBoolean.exb_True
                    Else
                        ' Check the default
                        If o_Options.DefconIgnoreLegends Then b__IgnoreLegends = enumExtendedBoolean.exb_True
                    End If
                End If
                b_Result = f_ExboolToBool(b__IgnoreLegends)
            End If
            Return b_Result
        End Get

        Set(ByVal b_IgnoreLegends As Boolean)
            ' Store as needed
            If b__IgnoreLegends <> f_BoolToExbool(b_IgnoreLegends) Then
                b__IgnoreLegends = f_BoolToExbool(b_IgnoreLegends)
                p_WriteDocSetting(o__Map.Document, "IgnoreLegends", b_IgnoreLegends, B_DefIgnoreLegends)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Builds one legend subtree per loaded group inside an undoable transaction, with the same
    ''' blocking start and poll as UpdateMarkers.
    ''' </summary>
    Friend Sub InsertGroupLegends()
        m_GroupLegendsTransaction = o__Map.Document.NewTransaction(My.Resources.T_AddInName & ".3")
        If Not m_GroupLegendsTransaction Is Nothing Then
            Dim b_IsSuspended As Boolean

            ' Disable topic events while the transaction runs
            p_SuspendTopicEvents( b_IsSuspended )
            m_GroupLegendsTransaction.Start()
            ' Give it a chance to set the flag
            Threading.Thread.Sleep(10)
            While m_GroupLegendsTransaction.IsExecuting
                ' This is perfectly safe for a normal .NET shutdown (though not a server thread shutdown)
                Threading.Thread.Sleep(5)
            End While
            p_RestoreTopicEvents( b_IsSuspended )
        Else
            p_GroupLegendsTransaction(o__Map.Document)
        End If
        m_GroupLegendsTransaction = Nothing
    End Sub

    ''' <summary>
    ''' Legends go under the primary selection, or under a new main topic when nothing is selected.
    ''' Groups come out in e_GroupTypeOrder, the order LoadSettingsAndMarkers loads them.
    ''' </summary>
    Private Sub p_GroupLegendsTransaction(ByVal m_Document As Mindjet.MindManager.Interop.Document) Handles m_GroupLegendsTransaction.Fire
        Dim e_Type As MmMapMarkerGroupType
        Dim m_CentralTopic As Mindjet.MindManager.Interop.Topic = Nothing
        Dim o_TopicWrapper As clsTopicWrapper = Nothing

        Dim m_GroupLegendTopic As Mindjet.MindManager.Interop.Topic
        Dim i_Group As Integer
        Dim i_Marker As Integer

        ' Get the first topic
        If Not f_GetPrimarySelection(m_CentralTopic, m_Document) Then _
                                m_CentralTopic = m_Document.CentralTopic.AddSubTopic(f_GetMessage(470))

        ' Iterate by group order
        For Each e_Type In e_GroupTypeOrder
            For i_Group = 0 To i__Groups - 1
                If o__Groups(i_Group).Type = e_Type Then
                    ' Each group has its own Try, so a failure keeps the legends already built and
                    ' carries on with the next group.
                    Try
                        m_GroupLegendTopic = m_CentralTopic.AddSubTopic(o__Groups(i_Group).Name)
                        o_ActiveLegends.AttachGroupLegend(m_GroupLegendTopic, True)
                        o_ActiveLegends.WriteGroupLegend(m_GroupLegendTopic, o__Groups(i_Group).Type, _
                                                         o__Groups(i_Group).Name, o__Groups(i_Group).IsMutex, o__Groups(i_Group).Behaviour, True)
                        ' Add child markers
                        For i_Marker = 0 To o__Groups(i_Group).Count - 1
                            ' Catchall markers get no legend entry.
                            If Not o__Groups(i_Group)(i_Marker).IsCatchall And Not o__Groups(i_Group)(i_Marker).FullName = f_GetMessage(80) Then
                                ' Marker is not a catchall
                                o_TopicWrapper = New clsTopicWrapper(m_GroupLegendTopic.AddSubTopic(o__Groups(i_Group)(i_Marker).Name), o__Map.HideCompletedTasks)
                                o__Groups(i_Group)(i_Marker).SetMarker(o_TopicWrapper, True)
                                o_ActiveLegends.WriteMarkerLegend(o_TopicWrapper.Topic, True, True, o__Groups(i_Group).Type)
                                o_TopicWrapper.Destroy()
                                o_TopicWrapper = Nothing
                            End If
                        Next i_Marker
                        m_GroupLegendTopic.SetLevelOfDetail(0)
                    Catch ex As Exception
                        p_HandleError("In p_GroupLegendsTransaction()", "", ex)
                    End Try
                End If
            Next i_Group
        Next e_Type

        m_GroupLegendTopic = Nothing
        m_CentralTopic = Nothing
        ' An exception between creating and destroying the wrapper leaves it alive; this releases
        ' it.
        If o_TopicWrapper IsNot Nothing Then
            o_TopicWrapper.Destroy()
            o_TopicWrapper = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Existing groups are destroyed and cached settings reset first, so every call rebuilds the
    ''' set. Groups are added in e_GroupTypeOrder rather than document order, so a group's index
    ''' follows its type order.
    ''' </summary>
    Friend Sub LoadSettingsAndMarkers(Optional ByVal b_ManagedOnly As Boolean = True, Optional ByVal b_LoadGroups As Boolean = True)
        ' Loads the settings of the map's marker groups into the markerset.
        ' If b_ManagedOnly = True, then no data is stored for the unmanaged groups.
        ' If b_ManagedOnly = False, then all groups are converted to clsMarkerGroup groups.
        ' If b_LoadGroups = False, the markers of the groups are not loaded.

        ' ******** LOAD SETTINGS INTO current group ********
        Dim i_Priority As Integer
        Dim m_Marker As Mindjet.MindManager.Interop.MapMarker
        Dim o_MarkerGroup As clsMarkerGroup
        Dim i_CurrentMarker As Integer
        Dim b_MutuallyExclusive As Boolean
        Dim s_Name As String
        Dim e_Behaviour As enumManagedBehaviour
        Dim e_GroupType As MmMapMarkerGroupType
        Dim m_MarkerGroup As Mindjet.MindManager.Interop.MapMarkerGroup

        ' Initialize
        m_MarkerGroup = Nothing
        m_Marker = Nothing
        o_MarkerGroup = Nothing
        e_Behaviour = enumManagedBehaviour.mgb_Unmanaged
        b_MutuallyExclusive = False
        s_Name = ""

        ' Reset settings and destroy current groups
        Me.HasConfiguration = False            ' Force load/setup
        p_DestroyGroups()

        ' Iterate all groups
        For Each e_GroupType In e_GroupTypeOrder
            ' See if we have a group with the correct type
            For Each m_MarkerGroup In o__Map.Document.MapMarkerGroups
                If e_GroupType = m_MarkerGroup.Type Then
                    ' This is the right group
                    b_MutuallyExclusive = m_MarkerGroup.MutuallyExclusive
                    s_Name = m_MarkerGroup.Name

                    ' Validate the behaviour based on whether we want to load settings from CGRP or DEFCON
                    e_Behaviour = f_ValidateGroupBehaviour(f_GroupBehaviourFromGroup(m_MarkerGroup, Me.HasCustomConfig), _
                                                           b_MutuallyExclusive, e_GroupType)

                    ' Only process if not b_ManagedOnly or b_ManagedOnly and the group is managed.
                    If Not b_ManagedOnly Or (b_ManagedOnly And e_Behaviour <> enumManagedBehaviour.mgb_Unmanaged) Then

                        Select Case e_GroupType
                            Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPriority
                                ' Load the predefined markers
                                o_MarkerGroup = Me.Add(m_MarkerGroup, e_GroupType, b_MutuallyExclusive, e_Behaviour)
                                If b_LoadGroups Then
                                    i_CurrentMarker = 1
                                    ' Add the markers to the group in the correct order
                                    For i_Priority = 0 To UBound(e_PriorityEnums)
                                        m_Marker = Nothing
                                        If i_CurrentMarker <= m_MarkerGroup.Count Then
                                            If m_MarkerGroup(i_CurrentMarker).Icon.Name = f_IndexToPriorityName(i_Priority) Then
                                                ' Set the m_Marker to the next marker in line
                                                m_Marker = m_MarkerGroup(i_CurrentMarker)
                                                i_CurrentMarker += 1
                                            End If
                                        End If
                                        ' This handles both the case where the marker is present, and when it is either missing or not correct
                                        o_MarkerGroup.AddMarker(m_Marker, "", -9999)
                                    Next
                                End If
                            Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPercentage
                                ' Load the predefined markers
                                o_MarkerGroup = Me.Add(m_MarkerGroup, e_GroupType, b_MutuallyExclusive, e_Behaviour)
                                If b_LoadGroups Then
                                    i_CurrentMarker = 1
                                    ' Add the markers to the group in the correct order
                                    For i_Priority = 0 To UBound(i_PercentCompleteValues)
                                        m_Marker = Nothing
                                        If i_CurrentMarker <= m_MarkerGroup.Count Then
                                            If m_MarkerGroup(i_CurrentMarker).Icon.Name = f_IndexToPercentCompleteName(i_Priority) Then
                                                ' Set the m_Marker to the next marker in line
                                                m_Marker = m_MarkerGroup(i_CurrentMarker)
                                                i_CurrentMarker += 1
                                            End If
                                        End If
                                        ' This handles both the case where the marker is present, and when it is either missing or not correct
                                        o_MarkerGroup.AddMarker(m_Marker, "", -9999)
                                    Next
                                End If
                            Case MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor, MmMapMarkerGroupType.mmMapMarkerGroupTypeFontColor
                                ' Load the markers
                                o_MarkerGroup = Me.Add(m_MarkerGroup, e_GroupType, b_MutuallyExclusive, e_Behaviour)
                                If b_LoadGroups Then
                                    For Each m_Marker In m_MarkerGroup
                                        o_MarkerGroup.AddMarker(m_Marker, "", -9999)
                                    Next
                                End If
                                ' Add an empty marker too
                                o_MarkerGroup.AddMarker(Nothing, "", -9999)
                            Case Else
                                ' Load the custom markers
                                o_MarkerGroup = Me.Add(m_MarkerGroup, e_GroupType, b_MutuallyExclusive, e_Behaviour)
                                If b_LoadGroups Then
                                    For Each m_Marker In m_MarkerGroup
                                        o_MarkerGroup.AddMarker(m_Marker, "", -9999)
                                    Next
                                End If

                        End Select
                    End If
                End If
            Next
            ' Only one of these per type, but since there are more objects in the collection we cannot exit early
        Next e_GroupType
        m_Marker = Nothing
        m_MarkerGroup = Nothing
        o_MarkerGroup = Nothing
    End Sub

    ''' <summary>
    ''' Always reports swp_Finished; no stepwise checking is done.
    ''' </summary>
    Friend Function CheckMarkerSetByStep() As enumStepwiseProgress
        ' For later use
        Return enumStepwiseProgress.swp_Finished
    End Function

    ''' <summary>
    ''' Grows the array by one slot per call. The index given to the group's constructor equals its
    ''' array position, and the per-group lists and FindGroups index groups by that position.
    ''' </summary>
    Friend Function Add(ByVal m_Group As Mindjet.MindManager.Interop.MapMarkerGroup, _
                        ByVal e_Type As MmMapMarkerGroupType, ByVal b_IsMutex As Boolean, _
                        ByVal e_Behaviour As enumManagedBehaviour) As clsMarkerGroup
        ' Add a group. No error handling.
        ReDim Preserve o__Groups(i__Groups)
        o__Groups(i__Groups) = New clsMarkerGroup(o__Map, Me, m_Group, i__Groups, e_Type, b_IsMutex, e_Behaviour)
        Add = o__Groups(i__Groups)
        i__Groups += 1
    End Function

    ''' <summary>
    ''' Returns e__UpdateProgress after the work. swc_Abort does not change it, so the caller sees
    ''' the state of the last step that ran.
    ''' </summary>
    Friend Function UpdateMarkers(ByVal e_StepControl As enumStepwiseControl, ByVal b_UpdateActiveLegends As Boolean, _
                                  Optional ByVal m_Topic As Mindjet.MindManager.Interop.Topic = Nothing) As enumStepwiseProgress
        ' Every call performs one step of the update, unless the client wants to continue to the finish.
        ' p_UpdateMarkers is the real workhorse for this routine, and can be called multiple times without starting a transaction

        ' ******

        If e_StepControl = enumStepwiseControl.swc_Abort Then
            ' Client aborts. This is the ONLY possible way to abort from the outside.
            o__SetStack.Flush()
            b__UpdateActiveLegends = False
        Else
            If e_StepControl = enumStepwiseControl.swc_Restart Or e_StepControl = enumStepwiseControl.swc_RestartToFinish Then
                ' Restart is forced
                o__SetStack.Flush()
                e__UpdateProgress = enumStepwiseProgress.swp_Idle
                ' A restart can switch the legend refresh on but never off; it is cleared at the
                ' end of a run or on abort.
                If b_UpdateActiveLegends Then b__UpdateActiveLegends = True
                ' With WarnBeforeOverwrite the run starts undecided; otherwise it starts approved.
                ' Only exb_False stops the later steps.
                e_Continue = IIf(o_Options.WarnBeforeOverwrite, enumExtendedBoolean.exb_Neither, enumExtendedBoolean.exb_True)
                p_RefreshCalendar()
            End If

            ' Next update marker(s)
            p_UpdateMarkers(False, m_Topic)

            ' Update continuously if required
            If e_StepControl = enumStepwiseControl.swc_ContinueToFinish Or e_StepControl = enumStepwiseControl.swc_RestartToFinish Then
                ' Everything that is done can be undone with the transaction.
                o_frmProgress.SetMaximum( o__Map.Document.Range(MmRange.mmRangeAllTopics, False).Count )
                ' The single step above ran outside any transaction, and m_Topic applied only to
                ' it. With a ToFinish control, all remaining steps run inside this transaction as
                ' one undo unit.
                m_UpdateTransaction = o__Map.Document.NewTransaction(My.Resources.T_AddInName & ".1")
                If Not m_UpdateTransaction Is Nothing Then
                    Dim b_IsSuspended As Boolean

                    ' Disable topic events while the transaction runs
                    p_SuspendTopicEvents( b_IsSuspended )
                    m_UpdateTransaction.Start()
                    ' Give it a chance to set the flag
                    Threading.Thread.Sleep(10)
                    ' Polling blocks the caller until the handler has finished. Topic events are
                    ' therefore restored, and the transaction cleared, only after the whole run.
                    While m_UpdateTransaction.IsExecuting
                        ' This is perfectly safe for a normal .NET shutdown (though not a server thread shutdown)
                        Threading.Thread.Sleep(5)
                    End While
                    p_RestoreTopicEvents( b_IsSuspended )
                Else
                    ' Without a transaction object the handler runs directly, so the same loop
                    ' runs with no undo grouping set up here.
                    p_UpdateTransaction(o__Map.Document)
                End If
                ' Clearing the WithEvents field detaches Fire, so p_UpdateTransaction no longer
                ' reacts to this transaction.
                m_UpdateTransaction = Nothing
                o_frmProgress.SetMaximum( 0 )
            End If
        End If
        Return e__UpdateProgress
    End Function

    ''' <summary>
    ''' Runs steps with progress reporting until finished or aborted. sms_1_UpdateHotList, an abort
    ''' in sms_3_UpdateTopic, or a run already parked at sms_1_None ends the loop.
    ''' </summary>
    Private Sub p_UpdateTransaction(ByVal m_Document As Mindjet.MindManager.Interop.Document) Handles m_UpdateTransaction.Fire
        Do
            p_UpdateMarkers(True)
        Loop Until e__UpdateProgress = enumStepwiseProgress.swp_Finished Or e__UpdateProgress = enumStepwiseProgress.swp_Aborted
    End Sub

    ''' <summary>
    ''' Each call runs one state of the walk and returns. Item(0) is the frame of the topic being
    ''' worked on and Item(-1) is its parent frame. Every call first sets progress to swp_Pending,
    ''' so a step that sets nothing else reports Pending to the caller. Counts and items are re-read
    ''' from the live document on every step, so the counters only line up while the tree is not
    ''' edited between steps.
    ''' </summary>
    Private Sub p_UpdateMarkers(ByVal b_NotifyProgress As Boolean, _
                                Optional ByVal m_Topic As Mindjet.MindManager.Interop.Topic = Nothing)
        ' Performs a single step of the update.
        ' Tracks where we are in order to be restartable
        Dim b_IncludeSubFloats As Boolean
        Dim i_Group As Integer
        Dim o_PhysicalMarkers As clsIntLists
        Dim o_AutoMarkers As clsIntLists
        Dim o_TopicWrapper As clsTopicWrapper
        Dim o_SynchMarkers As clsIntLists
        Dim o_SynchSig As clsSignatureList
        Dim o_CurrWrapper As clsTopicWrapper
        Dim o_SetStack As clsSetStack

        ' Check whether we include filtered topics
        b_IncludeSubFloats = IncludeFiltered

        ' Initialize pointers
        e__UpdateProgress = enumStepwiseProgress.swp_Pending

        ' Set shortcuts
        o_SetStack = o__SetStack

        ' Set the initial node if one is passed
        If Not m_Topic Is Nothing Then
            o_SetStack.Item(0).Topic = m_Topic
            o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_1_StartTree
        End If

        ' Push leaves the current frame's NextStep unchanged. After the child frame is popped, the
        ' same Proc state runs again and takes the next item.
        Select Case o_SetStack.Item(0).NextStep
            Case enumSetMarkerStep.sms_1_StartTree
                ' We have just started and are now processing the root
                Debug.Print( "STEP - sms_1_StartTree - " & o_SetStack.Item( 0 ).Topic.Text )
                ' A tree's markers are collected in the parent frame's lists, so a fresh set is
                ' made there before the tree's topics add to it. Each main topic pushed from sms_2
                ' replaces the central frame's SubLists, so nothing carries from one main topic
                ' into the next.
                o_SetStack.Item( -1 ).SubLists = New clsIntLists( Me )
                o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_1_StartTopic

            Case enumSetMarkerStep.sms_1_StartTopic
                ' Each topic gets its own SubLists. Its children's sms_3_FinishTopic adds their
                ' physical markers there, and sms_3_UpdateTopic uses them as the exherited input.
                Debug.Print( "STEP - sms_1_StartTopic" )

                ' Initialize the physical marker lists
                o_SetStack.Item(0).SubLists = New clsIntLists(Me)

                ' Decide whether to start here or skip the marker processing of the central topic
                If o_SetStack.Item(0).Topic.IsCentralTopic And Not Me.RollupCT Then
                    ' Process the main topics only
                    o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_2_CheckMainTopics
                Else
                    ' Only process if the topic contains changes
                    If o__Map.ContainsChangedTopic(o_SetStack.Item(0).Topic) Then
                        ' With RollupCT, the central topic takes floating topics, relationship
                        ' callouts and subtopics as children. Other topics take callouts, the
                        ' boundary summary topic and subtopics. Floating topics and relationships
                        ' are only walked from the central topic.
                        If o_SetStack.Item(0).Topic.IsCentralTopic Then
                            ' Start with the floating topics
                            o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_3_CheckFloatingTopics
                            Debug.Print( "STEP - sms_1_StartTopic COMPLETE - Level 2 jump" )
                        Else
                            ' Start at the very beginning (callouts come first)
                            o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_3_CheckCalloutTopics
                            Debug.Print( "STEP - sms_1_StartTopic COMPLETE - Level 3+ jump" )
                        End If
                    Else
                        Debug.Print( "STEP - sms_1_StartTopic COMPLETE" )
                        ' An unchanged topic's subtree is not walked. sms_3_FinishTopic still adds
                        ' this topic's current physical markers to the parent, so the parent's
                        ' rollup stays complete.
                        o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_3_FinishTopic
                    End If
                End If

            Case enumSetMarkerStep.sms_2_CheckMainTopics
                ' Iterate through all children (subtopics) directly
                Debug.Print( "STEP - sms_2_CheckMainTopics - " & o_SetStack.Item( 0 ).Topic.Text )
                o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_2_CheckFloatingTopics
                If o_SetStack.Item(0).Topic.SubTopics(b_IncludeSubFloats).Count > 0 Then
                    o_SetStack.Item(0).Counter1 = 0
                    o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_2_ProcMainTopics
                End If

            Case enumSetMarkerStep.sms_2_ProcMainTopics
                ' Parse child nodes on the level; each is treated as root of a new tree
                Debug.Print( "STEP - sms_2_ProcMainTopics" )
                If o_SetStack.Item(0).Counter1 < o_SetStack.Item(0).Topic.SubTopics(b_IncludeSubFloats).Count Then
                    ' Still some child topics to process
                    o_SetStack.Item(0).Counter1 += 1
                    o_SetStack.Push(o_SetStack.Item(0).Topic.SubTopics(b_IncludeSubFloats).Item(o_SetStack.Item(0).Counter1), _
                                    enumSetMarkerStep.sms_1_StartTree)
                Else
                    o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_2_CheckFloatingTopics
                End If

            Case enumSetMarkerStep.sms_2_CheckFloatingTopics
                Debug.Print( "STEP - sms_2_CheckFloatingTopics - " & o_SetStack.Item( 0 ).Topic.Text )
                o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_2_CheckRelationships
                If o_SetStack.Item(0).Topic.Document.FloatingTopics(b_IncludeSubFloats).Count > 0 Then
                    o_SetStack.Item(0).Counter1 = 0
                    o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_2_ProcFloatingTopics
                End If

            Case enumSetMarkerStep.sms_2_ProcFloatingTopics
                ' Parse floating nodes on the level; here they are really a tree root
                Debug.Print( "STEP - sms_2_ProcFloatingTopics" )
                If o_SetStack.Item(0).Counter1 < o_SetStack.Item(0).Topic.Document.FloatingTopics(b_IncludeSubFloats).Count Then
                    ' Still some floating topics to process
                    o_SetStack.Item(0).Counter1 += 1
                    o_SetStack.Push(o_SetStack.Item(0).Topic.Document.FloatingTopics(b_IncludeSubFloats).Item(o_SetStack.Item(0).Counter1), _
                                    enumSetMarkerStep.sms_1_StartTree)
                Else
                    o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_2_CheckRelationships
                End If

            Case enumSetMarkerStep.sms_2_CheckRelationships
                Debug.Print( "STEP - sms_2_CheckRelationships - " & o_SetStack.Item( 0 ).Topic.Text )
                o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_2_FinishTopic
                If o_SetStack.Item(0).Topic.Document.Range(MmRange.mmRangeAllRelationships, False).Count > 0 Then
                    o_SetStack.Item(0).Counter2 = 0
                    ' Go through the relationships
                    o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_2_CheckRelationshipCallouts
                End If

            ' One relationship is examined per step. When it has no callouts, NextStep stays here
            ' and the next call moves Counter2 on. Counter1 is reused for the callouts of the
            ' relationship at Counter2.
            Case enumSetMarkerStep.sms_2_CheckRelationshipCallouts
                Debug.Print( "STEP - sms_2_CheckRelationshipCallouts - " & o_SetStack.Item( 0 ).Topic.Text )
                If o_SetStack.Item(0).Counter2 < o_SetStack.Item(0).Topic.Document.Range(MmRange.mmRangeAllRelationships, False).Count Then
                    o_SetStack.Item(0).Counter2 += 1
                    If CType(o_SetStack.Item(0).Topic.Document.Range(MmRange.mmRangeAllRelationships, False).Item(o_SetStack.Item(0).Counter2), Relationship).CalloutTopics(b_IncludeSubFloats).Count > 0 Then
                        ' When we find callouts. We need a 2 counter loop for the callout check
                        o_SetStack.Item(0).Counter1 = 0
                        o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_2_ProcRelationshipCallouts
                    End If
                Else
                    o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_2_FinishTopic
                End If

            ' The relationship is looked up again by Counter2 on every visit, so Counter2 must not
            ' change while its callouts are being pushed.
            Case enumSetMarkerStep.sms_2_ProcRelationshipCallouts
                Debug.Print( "STEP - sms_2_ProcRelationshipCallouts - " & o_SetStack.Item( 0 ).Topic.Text )
                If o_SetStack.Item(0).Counter1 < CType(o_SetStack.Item(0).Topic.Document.Range(MmRange.mmRangeAllRelationships, False).Item(o_SetStack.Item(0).Counter2), Relationship).CalloutTopics(b_IncludeSubFloats).Count Then
                    ' Still some callout topics to process
                    o_SetStack.Item(0).Counter1 += 1
                    o_SetStack.Push(CType(o_SetStack.Item(0).Topic.Document.Range(MmRange.mmRangeAllRelationships, False).Item(o_SetStack.Item(0).Counter2), Relationship).CalloutTopics(b_IncludeSubFloats).Item(o_SetStack.Item(0).Counter1), _
                                    enumSetMarkerStep.sms_1_StartTree)
                Else
                    ' Go back through the loop
                    o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_2_CheckRelationshipCallouts
                End If

            ' Central topic on the sms_2 path: its main topics were rolled up as separate trees,
            ' so o_PhysicalMarkers stays empty and is the exherited list given to the hotlist.
            Case enumSetMarkerStep.sms_2_FinishTopic
                Debug.Print( "STEP - sms_2_FinishTopic - " & o_SetStack.Item( 0 ).Topic.Text )
                ' Manage signature and topic
                o_SynchSig = New clsSignatureList(o_SetStack.Item(0).Topic)
                o_SynchMarkers = New clsIntLists(Me)
                o_AutoMarkers = New clsIntLists(Me)
                o_PhysicalMarkers = New clsIntLists(Me)
                o_CurrWrapper = New clsTopicWrapper(o_SetStack.Item(0).Topic, Me.o__Map.HideCompletedTasks)
                GetMarkers(o_CurrWrapper, o_SynchMarkers, o_AutoMarkers)

                ' Set all groups in order
                For i_Group = 0 To i__Groups - 1
                    If Not o__Groups(i_Group).SetExheritedMarkers(e_Continue, o_CurrWrapper, o_SynchSig, _
                                                                  o_SynchMarkers, o_AutoMarkers, True) Then
                        ' User abort
                        Exit For
                    Else
                        ' Each group that completes has its auto list merged into its synch list.
                        ' An abort leaves that group and all later groups unmerged.
                        o_SynchMarkers.Item(i_Group).Import(o_AutoMarkers.Item(i_Group), True)
                    End If
                Next
                If e_Continue <> enumExtendedBoolean.exb_False Then
                    ' OK, done
                    RemoveSignedMarkers(o_CurrWrapper, o_SynchSig, o_SynchMarkers, True)
                End If
                ' The hotlist is refreshed even after an abort, from whatever the synch lists hold
                ' at that point.
                p_RefreshTopicOnHotList(o_CurrWrapper, o__Map.HotList, o_SynchSig, o_SynchMarkers, o_PhysicalMarkers)
                ' Save the signature and reset the update map flag.  Then continue up the tree
                o_SynchSig.Save()
                o__Map.ClearChangedTopic(o_SetStack.Item(0).Topic)

                ' Clean up before leaving
                o_SynchMarkers.Destroy()
                o_SynchMarkers = Nothing
                o_AutoMarkers.Destroy()
                o_AutoMarkers = Nothing
                o_PhysicalMarkers.Destroy()
                o_PhysicalMarkers = Nothing
                o_SynchSig.Destroy()
                o_SynchSig = Nothing
                o_CurrWrapper.Destroy()
                o_CurrWrapper = Nothing
                ' ---------------------------------------------------------
                ' Conclude processing this node
                o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_1_FinishTopic
                ' Going back up the ladder

            Case enumSetMarkerStep.sms_3_CheckFloatingTopics
                Debug.Print( "STEP - sms_3_CheckFloatingTopics - " & o_SetStack.Item( 0 ).Topic.Text )
                o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_3_CheckRelationships
                If o_SetStack.Item(0).Topic.Document.FloatingTopics(b_IncludeSubFloats).Count > 0 Then
                    o_SetStack.Item(0).Counter1 = 0
                    o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_3_ProcFloatingTopics
                End If

            Case enumSetMarkerStep.sms_3_ProcFloatingTopics
                ' Parse floating nodes on the level
                Debug.Print( "STEP - sms_3_ProcFloatingTopics - " & o_SetStack.Item( 0 ).Topic.Text )
                If o_SetStack.Item(0).Counter1 < o_SetStack.Item(0).Topic.Document.FloatingTopics(b_IncludeSubFloats).Count Then
                    ' Still some floating topics to process
                    o_SetStack.Item(0).Counter1 += 1
                    ' Floating topics are pushed at sms_1_StartTopic, not sms_1_StartTree, so
                    ' under RollupCT their markers roll into the central topic.
                    o_SetStack.Push(o_SetStack.Item(0).Topic.Document.FloatingTopics(b_IncludeSubFloats).Item(o_SetStack.Item(0).Counter1), _
                                    enumSetMarkerStep.sms_1_StartTopic)
                Else
                    ' Process relationships too
                    o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_3_CheckRelationships
                End If

            Case enumSetMarkerStep.sms_3_CheckCalloutTopics
                ' Parse callout nodes on the level
                Debug.Print( "STEP - sms_3_CheckCalloutTopics - " & o_SetStack.Item( 0 ).Topic.Text )
                o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_3_CheckSummaryTopic
                If o_SetStack.Item(0).Topic.CalloutTopics(b_IncludeSubFloats).Count > 0 Then
                    o_SetStack.Item(0).Counter1 = 0
                    o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_3_ProcCalloutTopics
                End If

            Case enumSetMarkerStep.sms_3_ProcCalloutTopics
                ' Parse callout nodes on the level
                Debug.Print( "STEP - sms_3_ProcCalloutTopics" )
                If o_SetStack.Item(0).Counter1 < o_SetStack.Item(0).Topic.CalloutTopics(b_IncludeSubFloats).Count Then
                    ' Still some callout topics to process
                    o_SetStack.Item(0).Counter1 += 1
                    o_SetStack.Push(o_SetStack.Item(0).Topic.CalloutTopics(b_IncludeSubFloats).Item(o_SetStack.Item(0).Counter1), _
                                    enumSetMarkerStep.sms_1_StartTopic)
                Else
                    o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_3_CheckSummaryTopic
                End If

            Case enumSetMarkerStep.sms_3_CheckSummaryTopic
                ' Do not check filter for the boundary
                Debug.Print( "STEP - sms_3_CheckSummaryTopic - " & o_SetStack.Item( 0 ).Topic.Text )
                o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_3_CheckSubtopics
                If o_SetStack.Item(0).Topic.HasBoundary Then
                    If o_SetStack.Item(0).Topic.Boundary.HasSummaryTopic Then
                        o_SetStack.Push(o_SetStack.Item(0).Topic.Boundary.SummaryTopic, _
                                        enumSetMarkerStep.sms_1_StartTopic)
                    End If
                End If

            Case enumSetMarkerStep.sms_3_CheckRelationships
                Debug.Print( "STEP - sms_3_CheckRelationships - " & o_SetStack.Item( 0 ).Topic.Text )
                o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_3_CheckSubtopics
                If o_SetStack.Item(0).Topic.Document.Range(MmRange.mmRangeAllRelationships, False).Count > 0 Then
                    o_SetStack.Item(0).Counter2 = 0
                    ' Go through the relationships
                    o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_3_CheckRelationshipCallouts
                End If

            Case enumSetMarkerStep.sms_3_CheckRelationshipCallouts
                Debug.Print( "STEP - sms_3_CheckRelationshipCallouts - " & o_SetStack.Item( 0 ).Topic.Text )
                If o_SetStack.Item(0).Counter2 < o_SetStack.Item(0).Topic.Document.Range(MmRange.mmRangeAllRelationships, False).Count Then
                    o_SetStack.Item(0).Counter2 += 1
                    If CType(o_SetStack.Item(0).Topic.Document.Range(MmRange.mmRangeAllRelationships, False).Item(o_SetStack.Item(0).Counter2), Relationship).CalloutTopics(b_IncludeSubFloats).Count > 0 Then
                        ' When we find callouts. We need a 2 counter loop for the callout check
                        o_SetStack.Item(0).Counter1 = 0
                        o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_3_ProcRelationshipCallouts
                    End If
                Else
                    o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_3_CheckSubtopics
                End If

            Case enumSetMarkerStep.sms_3_ProcRelationshipCallouts
                Debug.Print( "STEP - sms_3_ProcRelationshipCallouts - " & o_SetStack.Item( 0 ).Topic.Text )
                If o_SetStack.Item(0).Counter1 < CType(o_SetStack.Item(0).Topic.Document.Range(MmRange.mmRangeAllRelationships, False).Item(o_SetStack.Item(0).Counter2), Relationship).CalloutTopics(b_IncludeSubFloats).Count Then
                    ' Still some callout topics to process
                    o_SetStack.Item(0).Counter1 += 1
                    o_SetStack.Push(CType(o_SetStack.Item(0).Topic.Document.Range(MmRange.mmRangeAllRelationships, False).Item(o_SetStack.Item(0).Counter2), Relationship).CalloutTopics(b_IncludeSubFloats).Item(o_SetStack.Item(0).Counter1), _
                                    enumSetMarkerStep.sms_1_StartTopic)
                Else
                    ' Go back through the loop
                    o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_3_CheckRelationshipCallouts
                End If

            Case enumSetMarkerStep.sms_3_CheckSubtopics
                o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_3_UpdateTopic
                If o_SetStack.Item(0).Topic.SubTopics(b_IncludeSubFloats).Count > 0 Then
                    o_SetStack.Item(0).Counter1 = 0
                    o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_3_ProcSubtopics
                End If

            Case enumSetMarkerStep.sms_3_ProcSubtopics
                ' Parse child nodes on the level
                Debug.Print( "STEP - sms_3_ProcSubtopics" )
                If o_SetStack.Item(0).Counter1 < o_SetStack.Item(0).Topic.SubTopics(b_IncludeSubFloats).Count Then
                    ' Still some child topics to process
                    o_SetStack.Item(0).Counter1 += 1
                    o_SetStack.Push(o_SetStack.Item(0).Topic.SubTopics(b_IncludeSubFloats).Item(o_SetStack.Item(0).Counter1), _
                                    enumSetMarkerStep.sms_1_StartTopic)
                Else
                    ' All children have been processed and we can update the topic
                    o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_3_UpdateTopic
                End If

            Case enumSetMarkerStep.sms_3_UpdateTopic
                ' Manage signature and topic
                Debug.Print( "STEP - sms_3_UpdateTopic - " & o_SetStack.Item( 0 ).Topic.Text )
                o_SynchSig = New clsSignatureList(o_SetStack.Item(0).Topic)
                o_SynchMarkers = New clsIntLists(Me)
                o_AutoMarkers = New clsIntLists(Me)
                o_TopicWrapper = New clsTopicWrapper(o_SetStack.Item(0).Topic, Me.o__Map.HideCompletedTasks)

                ' Update legend if required
                If Me.b__UpdateActiveLegends Then
                    o_ActiveLegends.UpdateGroupLegend(o_SetStack.Item(0).Topic, True)
                End If

                ' GetMarkers obtains all relevant existing data
                GetMarkers(o_TopicWrapper, o_SynchMarkers, o_AutoMarkers)

                ' Recalculate the auto markers. Do ONLY if there is a marker group that has auto markers
                If Me.HasAutoMarkers Then
                    For i_Group = 0 To i__Groups - 1
                        If o__Groups(i_Group).HasAutoMarkers Then
                            If Not o__Groups(i_Group).SetExheritedMarkers(e_Continue, o_TopicWrapper, o_SynchSig, _
                                                                          o_SynchMarkers, o_AutoMarkers, True) Then
                                ' User aborts. Exit; do not do a thing.
                                Exit For
                            End If
                        End If
                    Next i_Group

                    ' The old list is replaced by the newly found one.
                    o_SynchMarkers.Import(o_AutoMarkers, True)
                End If

                ' Set all groups in order
                If e_Continue <> enumExtendedBoolean.exb_False Then
                    ' Exherited pass: the children's markers collected in this frame's SubLists
                    ' are applied group by group. A False return stops the remaining groups for
                    ' this topic.
                    For i_Group = 0 To i__Groups - 1
                        If Not o__Groups(i_Group).SetExheritedMarkers(e_Continue, o_TopicWrapper, o_SynchSig, _
                                                                      o_SynchMarkers, o_SetStack.Item(0).SubLists, False) Then
                            ' User aborts. Exit; do not do a thing.
                            Exit For
                        End If
                    Next i_Group
                End If

                ' Remove any markers that are signed but are not supposed to be on the topic
                If e_Continue <> enumExtendedBoolean.exb_False Then
                    ' Only signatures flagged abandoned are removed. Markers with no entry in the
                    ' signature list are never touched here.
                    RemoveSignedMarkers(o_TopicWrapper, o_SynchSig, o_SynchMarkers, True)
                End If
                p_RefreshTopicOnHotList(o_TopicWrapper, o__Map.HotList, o_SynchSig, _
                                        o_SynchMarkers, o_SetStack.Item(0).SubLists)
                ' Save the signature and reset the update map flag.  Then continue up the tree
                o_SynchSig.Save()
                o__Map.ClearChangedTopic(o_SetStack.Item(0).Topic)

                ' Clean up before leaving
                o_SynchMarkers.Destroy()
                o_SynchMarkers = Nothing
                o_AutoMarkers.Destroy()
                o_AutoMarkers = Nothing
                o_SynchSig.Destroy()
                o_SynchSig = Nothing
                o_TopicWrapper.Destroy()
                o_TopicWrapper = Nothing
                ' An abort leaves the frames on the stack and parks the current one at sms_1_None.
                ' A restart flushes the stack before the walk can run again.
                If e_Continue = enumExtendedBoolean.exb_False Then
                    e__UpdateProgress = enumStepwiseProgress.swp_Aborted
                    o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_1_None
                Else
                    e__UpdateProgress = enumStepwiseProgress.swp_Changed
                    ' Progress advances only here, once per updated topic. Skipped unchanged
                    ' topics and the central topic on the sms_2 path do not step, so the bar can
                    ' stop short of the total set by the caller.
                    If b_NotifyProgress Then o_frmProgress.PerformStep()
                    ' ---------------------------------------------------------
                    ' All children have been processed: finish this node
                    o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_3_FinishTopic
                End If

            Case enumSetMarkerStep.sms_3_FinishTopic
                ' Add the markers of this topic to the parent's lists
                Debug.Print( "STEP - sms_3_FinishTopic - " & o_SetStack.Item( 0 ).Topic.Text )
                ' Only physical markers go to the parent (the auto list is Nothing). The parent's
                ' exherited pass works from these.
                o_CurrWrapper = New clsTopicWrapper(o_SetStack.Item(0).Topic, Me.o__Map.HideCompletedTasks)
                Me.GetMarkers(o_CurrWrapper, o_SetStack.Item(-1).SubLists, Nothing)
                ' Clean up before leaving
                o_CurrWrapper.Destroy()
                o_CurrWrapper = Nothing
                o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_1_FinishTopic

            Case enumSetMarkerStep.sms_1_FinishTopic
                Debug.Print( "STEP - sms_1_FinishTopic - " & o_SetStack.Item( 0 ).Topic.Text )
                ' When the stack reports empty, the root frame has finished. Otherwise Pop returns
                ' to the parent, whose NextStep resumes its child loop.
                If o_SetStack.IsEmpty Then
                    ' Done - all children have been processed
                    o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_1_UpdateHotList
                Else
                    ' More to do; back up a level
                    o_SetStack.Pop()
                End If

            ' A run that has finished or aborted stays parked here and reports how it ended, so
            ' that a ToFinish call after it ends the loop in p_UpdateTransaction.
            Case enumSetMarkerStep.sms_1_None
                e__UpdateProgress = IIf(e_Continue = enumExtendedBoolean.exb_False, enumStepwiseProgress.swp_Aborted, enumStepwiseProgress.swp_Finished)

            ' This state sets swp_Finished for a run that has just ended. It also clears the
            ' legend flag, so the next run skips legends unless asked again.
            Case enumSetMarkerStep.sms_1_UpdateHotList
                ' Plain update of the current hotlist
                Debug.Print( "STEP - sms_1_UpdateHotList" )
                o_HotListPane.UpdateHotList()
                o_SetStack.Item(0).NextStep = enumSetMarkerStep.sms_1_None
                b__UpdateActiveLegends = False
                e__UpdateProgress = enumStepwiseProgress.swp_Finished
        End Select

        ' Release locals
        o_SetStack = Nothing
    End Sub

    ''' <summary>
    ''' The stack cannot resume after this. In this class only Destroy calls it.
    ''' </summary>
    Private Sub p_AbortStepProcess()
        ' Release stack, stepwise process is not to be recovered.
        o__SetStack.Destroy()
    End Sub

    ''' <summary>
    ''' With IgnoreLegends, a marker legend of a group's type gives no physical markers for that
    ''' group unless its text starts with "#". The text test runs once per call and is reused for
    ''' later groups.
    ''' </summary>
    Friend Sub GetMarkers(ByVal o_Topic As clsTopicWrapper, _
                          ByVal o_PhysicalLists As clsIntLists, _
                          ByVal o_AutoLists As clsIntLists)
        ' Collects the markers on a topic per group.
        ' If o_PhysicalLists <> Nothing, the physical markers are added to it.
        ' If o_AutoLists <> Nothing, it is filled with auto markers.
        Dim i_Group As Integer
        Dim b_Skip As Boolean = False
        Dim i_Legend As Integer = -1

        If o_PhysicalLists IsNot Nothing Then
            ' Get the explicitly stated markers
            For i_Group = 0 To i__Groups - 1
                b_Skip = False
                ' Reads the setting from the map's managed marker set, not from this instance.
                If o__Map.ManagedMarkerSet.IgnoreLegends(False) Then
                    ' Get explicit state for this legend
                    b_Skip = o_Topic.IsMarkerLegendByType(o__Groups(i_Group).Type)
                    If b_Skip Then
                        If i_Legend < 0 Then
                            ' Check whether the legend text starts with #
                            i_Legend = IIf(o_Topic.Text(True).StartsWith("#"), 1, 0)
                        End If
                        b_Skip = (i_Legend = 0)
                    End If
                End If
                o__Groups(i_Group).GetPhysicalMarkers(o_Topic, b_Skip, o_PhysicalLists)
            Next
        End If

        ' Group legends give no auto markers at all. Marker legends skip only the groups of their
        ' own type.
        If o_AutoLists IsNot Nothing AndAlso Not o_Topic.IsGroupLegend Then
            ' Get the automated markers; not for the legend of the group
            For i_Group = 0 To i__Groups - 1
                If o__Groups(i_Group).HasAutoMarkers Then
                    If Not o_Topic.IsMarkerLegendByType(o__Groups(i_Group).Type) Then
                        o__Groups(i_Group).GetAutoMarkers(o_Topic, o_AutoLists)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The bar maximum is the total topic count; RemoveTreeMarkers steps once per topic it visits.
    ''' </summary>
    Friend Sub RemoveAllMarkers(ByVal m_Document As Mindjet.MindManager.Interop.Document)
        o_frmProgress.SetMaximum( m_Document.Range( MmRange.mmRangeAllTopics, False ).Count )
        m_RemovalTransaction = o__Map.Document.NewTransaction(My.Resources.T_AddInName & ".2")
        If Not m_RemovalTransaction Is Nothing Then
            Dim b_IsSuspended As Boolean

            ' Disable topic events while the transaction runs
            p_SuspendTopicEvents( b_IsSuspended )
            m_RemovalTransaction.Start()
            ' Give it a chance to set the flag
            Threading.Thread.Sleep(10)
            While m_RemovalTransaction.IsExecuting
                ' This is perfectly safe for a normal .NET shutdown (though not a server thread shutdown)
                Threading.Thread.Sleep(5)
            End While
            p_RestoreTopicEvents( b_IsSuspended )
        Else
            p_RemovalTransaction(m_Document)
        End If
        m_RemovalTransaction = Nothing
        o_frmProgress.SetMaximum( 0 )
    End Sub

    Private Sub p_RemovalTransaction(ByVal m_Document As Mindjet.MindManager.Interop.Document) Handles m_RemovalTransaction.Fire
        RemoveTreeMarkers(True, m_Document.CentralTopic)
    End Sub

    ''' <summary>
    ''' Post-order: every subtopic, floating, callout, summary and relationship callout topic is
    ''' cleared before the topic itself, with one progress step per topic. Filtered topics are
    ''' included. An exception in one topic is handled inside that call, so its siblings and parent
    ''' still run, and the cleanup after the Try runs either way.
    ''' </summary>
    Friend Sub RemoveTreeMarkers(ByVal b_NotifyProgress As Boolean, ByVal m_Topic As Mindjet.MindManager.Interop.Topic)
        ' Remove all markers based on a recursive procedure
        Dim o_CurrTopic As Mindjet.MindManager.Interop.Topic
        Dim o_Relationship As Mindjet.MindManager.Interop.Relationship
        Dim o_SynchSig As clsSignatureList = Nothing
        Dim o_CurrWrapper As clsTopicWrapper = Nothing

        Try
            ' Subtopics
            For Each o_CurrTopic In m_Topic.SubTopics(True)
                RemoveTreeMarkers(b_NotifyProgress, o_CurrTopic)
            Next
            If m_Topic.IsCentralTopic Then
                ' Floating topics
                For Each o_CurrTopic In m_Topic.Document.FloatingTopics(True)
                    RemoveTreeMarkers(b_NotifyProgress, o_CurrTopic)
                Next
            Else
                ' Callouts
                For Each o_CurrTopic In m_Topic.CalloutTopics(True)
                    RemoveTreeMarkers(b_NotifyProgress, o_CurrTopic)
                Next
                If m_Topic.HasBoundary Then
                    ' Summary topic
                    If m_Topic.Boundary.HasSummaryTopic Then _
                        RemoveTreeMarkers(b_NotifyProgress, m_Topic.Boundary.SummaryTopic)
                End If
            End If
            ' ... relationships
            For Each o_Relationship In m_Topic.Relationships(False)
                For Each o_CurrTopic In o_Relationship.CalloutTopics(True)
                    RemoveTreeMarkers(b_NotifyProgress, o_CurrTopic)
                Next
            Next
            o_CurrWrapper = New clsTopicWrapper(m_Topic, Me.o__Map.HideCompletedTasks)

            ' Remove markers from the topic
            o_SynchSig = New clsSignatureList(o_CurrWrapper.Topic)
            ' With b_Abandoned = False, every signed marker is removed, not only abandoned ones.
            RemoveSignedMarkers(o_CurrWrapper, o_SynchSig, Nothing, False)

            ' Save the signature
            o_SynchSig.Save()

            ' Clean up
            o_CurrWrapper.Destroy()
            o_CurrWrapper = Nothing
            If b_NotifyProgress Then o_frmProgress.PerformStep()

        Catch ex As Exception
            p_HandleError("In p_RemoveMarkers()", "", ex)
        End Try
        If o_SynchSig IsNot Nothing Then
            o_SynchSig.Destroy()
            o_SynchSig = Nothing
        End If
        If o_CurrWrapper IsNot Nothing Then
            o_CurrWrapper.Destroy()
            o_CurrWrapper = Nothing
        End If
        o_CurrTopic = Nothing
        o_Relationship = Nothing
    End Sub

    ''' <summary>
    ''' Each signature is tried against every group whose signature is a prefix of it, so
    ''' overlapping group prefixes can remove a marker in more than one group. When physical lists
    ''' are given, the removed index is dropped so later hotlist work sees the removal.
    ''' </summary>
    Friend Sub RemoveSignedMarkers(ByVal o_Topic As clsTopicWrapper, _
                                   ByVal o_SigList As clsSignatureList, ByVal o_PhysicalLists As clsIntLists, _
                                   ByVal b_Abandoned As Boolean)
        ' Removes the signed markers from the topic; if b_Abandoned, only those whose signature is abandoned
        Dim i_Sig As Integer
        Dim i_Group As Integer
        Dim o_GroupList As New clsIntList(Nothing, Nothing)
        Dim o_Marker As clsMarker = Nothing
        Dim s_Current As String

        For i_Sig = 0 To o_SigList.Count - 1
            If Not b_Abandoned Or (b_Abandoned And o_SigList.Item(i_Sig).Abandon) Then
                ' This one has a marker that needs to be removed.
                ' Find the groups whose signature matches
                s_Current = o_SigList.Item(i_Sig).Text
                If FindGroups(s_Current, o_GroupList) Then
                    ' o_GroupList only contains valid indexes
                    For i_Group = 0 To o_GroupList.Count - 1
                        If o__Groups(o_GroupList.Item(i_Group)).FindMarker(s_Current, o_Marker) Then
                            o_Marker.RemoveMarker(o_Topic, True)
                            If o_PhysicalLists IsNot Nothing Then o_PhysicalLists(o_GroupList.Item(i_Group)).Remove(o_Marker.Index)
                        End If
                    Next
                End If
            End If
        Next

        o_Marker = Nothing
        o_GroupList.Destroy()
        o_GroupList = Nothing
    End Sub

    ''' <summary>
    ''' Clears o_GroupList first, so it is empty whenever False is returned.
    ''' </summary>
    Friend Function FindGroups(ByVal s_Signature As String, ByRef o_GroupList As clsIntList) As Boolean
        ' Finds the indexes of the marker groups with a marker signature prefix that matches this signature
        Dim i_Group As Integer
        FindGroups = False

        o_GroupList.Clear()
        For i_Group = 0 To i__Groups - 1
            If s_Signature.StartsWith(o__Groups(i_Group).Signature) Then
                o_GroupList.Add(i_Group)
            End If
        Next
        Return (o_GroupList.Count > 0)
    End Function

    ''' <summary>
    ''' Orphan is called for the topic before any Add, so the entries added below reflect its
    ''' current markers. Mutex groups add only the first local marker, and only when nothing was
    ''' inherited from the children. Other rollup groups add every local marker and ignore the
    ''' inherited list. HotListOnly groups add local markers without signature checks.
    ''' </summary>
    Private Sub p_RefreshTopicOnHotList(ByVal o_Topic As clsTopicWrapper, _
                                        ByVal o_HotList As clsHotList, ByVal o_SigList As clsSignatureList, _
                                        ByRef o_Local As clsIntLists, ByRef o_Exherited As clsIntLists)
        ' MODIFICATIONS HAVE TO TAKE PLACE (PARTIALLY) BOTH HERE AND IN Group.RecalcAllMarkers !!!!!
        '
        ' Adds the entries needed for (re)display of the HotList.
        Dim i_Group As Integer
        Dim i_Index As Integer
        Dim i_IndexCounter As Integer
        Dim o_Marker As clsMarker

        ' Update the hotlist markers.
        o_HotList.Orphan(N_NoIndex, N_NoIndex, o_Topic.Topic)
        For i_Group = 0 To i__Groups - 1
            Select Case o__Groups(i_Group).Behaviour
                Case enumManagedBehaviour.mgb_Combining, enumManagedBehaviour.mgb_OrderForwards, _
                    enumManagedBehaviour.mgb_OrderReverse, enumManagedBehaviour.mgb_Averaging
                    ' Local and exherited lists need different treatment
                    If o__Groups(i_Group).IsMutex Then
                        If o_Exherited.Item(i_Group).IsEmpty Then
                            If Not o_Local.Item(i_Group).IsEmpty Then
                                i_Index = o_Local.Item(i_Group).Item(0)
                                If i_Index <> N_NoIndex Then
                                    o_Marker = o__Groups(i_Group).Marker(i_Index)
                                    If f_CanShowTopic(i_Group, i_Index, o_Topic, o_SigList) Then
                                        ' Auto markers get two ContainsMarker checks with
                                        ' different flags and manual markers get one. The
                                        ' non-mutex branch below repeats the same tests, so keep
                                        ' both branches in step.
                                        If o_Marker.AutoMarkerType <> clsMarker.enumAutoMarkerType.amt_None Then
                                            ' Auto calculated markers are shown when there is an active instance
                                            If o_SigList.ContainsMarker(o_Marker.Signature(True), True, True) Then
                                                o_HotList.Add(i_Group, i_Index, o_Topic.Topic)
                                            Else
                                                If Not o_SigList.ContainsMarker(o_Marker.Signature(True), True, False) Then
                                                    o_HotList.Add(i_Group, i_Index, o_Topic.Topic)
                                                End If
                                            End If
                                        Else
                                            If Not o_SigList.ContainsMarker(o_Marker.Signature(True), False, True) Then
                                                o_HotList.Add(i_Group, i_Index, o_Topic.Topic)
                                            End If
                                        End If
                                    End If
                                    o_Marker = Nothing
                                End If
                            End If
                        End If
                    Else
                        For i_IndexCounter = 0 To o_Local.Item(i_Group).Count - 1
                            i_Index = o_Local.Item(i_Group).Item(i_IndexCounter)
                            If i_Index <> N_NoIndex Then
                                o_Marker = o__Groups(i_Group).Marker(i_Index)
                                If f_CanShowTopic(i_Group, i_Index, o_Topic, o_SigList) Then
                                    If o_Marker.AutoMarkerType <> clsMarker.enumAutoMarkerType.amt_None Then
                                        ' Auto calculated markers are shown when there is an active instance
                                        If o_SigList.ContainsMarker(o_Marker.Signature(True), True, True) Then
                                            o_HotList.Add(i_Group, i_Index, o_Topic.Topic)
                                        Else
                                            If Not o_SigList.ContainsMarker(o_Marker.Signature(True), True, False) Then
                                                o_HotList.Add(i_Group, i_Index, o_Topic.Topic)
                                            End If
                                        End If
                                    Else
                                        If Not o_SigList.ContainsMarker(o__Groups(i_Group).Marker(i_Index).Signature(True), False, True) Then
                                            o_HotList.Add(i_Group, i_Index, o_Topic.Topic)
                                        End If
                                    End If
                                End If
                                o_Marker = Nothing
                            End If
                        Next
                    End If

                Case enumManagedBehaviour.mgb_HotListOnly
                    ' Only add the LOCAL hotlist
                    For i_IndexCounter = 0 To o_Local.Item(i_Group).Count - 1
                        i_Index = o_Local.Item(i_Group).Item(i_IndexCounter)
                        If i_Index <> N_NoIndex Then
                            If f_CanShowTopic(i_Group, i_Index, o_Topic, o_SigList) Then
                                o_HotList.Add(i_Group, i_Index, o_Topic.Topic)
                            End If
                        End If
                    Next
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Catchall markers are never shown. With HideCompletedTasks, a hideable marker on a completed
    ''' task is hidden unless the topic's signatures hold the task complete marker.
    ''' </summary>
    Private Function f_CanShowTopic(ByVal i_GroupIndex As Integer, ByVal i_MarkerIndex As Integer, _
                                   ByVal o_Topic As clsTopicWrapper, _
                                   ByVal o_Siglist As clsSignatureList) As Boolean
        ' A marker is shown unless it's a catchall marker.  If, however, we hide completed tasks, then hideable markers (completion markers) must be hidden.
        Dim o_Marker As clsMarker
        f_CanShowTopic = False
        o_Marker = o__Groups(i_GroupIndex)(i_MarkerIndex)

        If Not o_Marker.IsCatchall Then
            f_CanShowTopic = True
            ' Checks whether the topic is a hideable completed task
            If o_Topic.IsCompleteTask AndAlso o__Map.HideCompletedTasks AndAlso o_Marker.IsHideable Then
                f_CanShowTopic = False
                ' For explicit topics show the task complete marker
                If (o__Map.ManagedMarkerSet.TaskCompleteMarker IsNot Nothing) AndAlso o_Siglist.ContainsMarker(o__Map.ManagedMarkerSet.TaskCompleteMarker.Signature(True), False, True) Then
                    f_CanShowTopic = True
                End If
            End If
        End If

        o_Marker = Nothing
    End Function

    Friend Function Check() As String
        ' Dumps basic characteristics for checking.
        Dim s_Result As String = ""
        Dim b_Bad As Boolean
        Dim i_Group1 As Integer
        Dim i_Group2 As Integer
        Dim i_Marker1 As Integer
        Dim i_Marker2 As Integer

        b_Bad = False
        s_Result &= "Verifying unique marker signatures... "
        For i_Group1 = 0 To i__Groups - 1
            For i_Marker1 = 0 To o__Groups(i_Group1).Count - 1
                For i_Group2 = 0 To i__Groups - 1
                    For i_Marker2 = 0 To o__Groups(i_Group2).Count - 1
                        If Not (i_Marker1 = i_Marker2 And i_Group1 = i_Group2) Then
                            If o__Groups(i_Group1).Marker(i_Marker1).Signature(True) = o__Groups(i_Group2).Marker(i_Marker2).Signature(True) Then
                                b_Bad = True
                                s_Result &= f_Format("%n%Duplicate marker signature %1% at G%2%/M%3% and G%4%/M%5%", _
                                                     f_Quote(o__Groups(i_Group1).Marker(i_Marker1).Signature(True)), _
                                                     i_Group1.ToString(), i_Marker1.ToString(), i_Group2.ToString(), i_Marker2.ToString())
                            End If
                        End If
                    Next i_Marker2
                Next i_Group2
            Next i_Marker1
        Next i_Group1
        If Not b_Bad Then s_Result &= "OK"
        Return s_Result
    End Function

    ''' <summary>
    ''' Reading IsEdited here moves the round-robin group pointer.
    ''' </summary>
    Friend Function Dump(ByVal s_Prefix As String, _
                         ByVal b_Extended As Boolean) As String
        ' Dumps content to string
        Dim i_Group As Integer
        Dim s_Result As String
        Dim s_Output As String = "%1% Marker List Document = %2%  Marker Group count: %3%%4%"

        s_Result = ""
        If b_Extended Then
            s_Result &= f_Format("%n%HasConfiguration: %1%", Me.HasConfiguration.ToString())
            s_Result &= f_Format("%n%HasDefaultConfig: %1%", Me.HasDefaultConfig.ToString())
            s_Result &= f_Format("%n%HasCustomConfig: %1%", Me.HasCustomConfig.ToString())
            s_Result &= f_Format("%n%IsEdited: %1%", Me.IsEdited.ToString())
            s_Result &= f_Format("%n%RollupCT: %1%", Me.RollupCT(False).ToString())
            s_Result &= f_Format("%n%IncludeFiltered: %1%", Me.IncludeFiltered(False).ToString())
            s_Result &= f_Format("%n%IncludeOrphans: %1%", Me.IncludeOrphans(False).ToString())
            For i_Group = 0 To i__Groups - 1
                s_Result &= f_Format("%n%%n%%1%", o__Groups(i_Group).Dump(s_Prefix & "G" & i_Group.ToString(), b_Extended))
            Next i_Group
        End If
        Dump = f_Format(s_Output, s_Prefix, f_Quote(o__Map.Document.Name), f_Quote(i__Groups.ToString()), s_Result)
    End Function

    ''' <summary>
    ''' Resets the count but keeps the array. The next Add's ReDim Preserve resizes it to the new
    ''' count.
    ''' </summary>
    Private Sub p_DestroyGroups()
        Dim i_Group As Integer
        For i_Group = 0 To i__Groups - 1
            o__Groups(i_Group).Destroy()
            o__Groups(i_Group) = Nothing
        Next i_Group
        i__Groups = 0
    End Sub
End Class

' Models one marker of a marker group in a MindManager map. It is built from a MapMarker, or from
' a name or ARGB color when no MapMarker is given. The constructor uses the group's type to derive
' a signature, an image key, hideability and auto-marker condition fields, and it prefixes the
' signature with the group's signature. GetPhysicalMarker and GetAutoMarker test a wrapped topic
' and return this marker's index or N_NoIndex. SetMarker and RemoveMarker write or clear the
' matching topic property, Sign reports the signature to a clsSignatureList, and Destroy drops the
' object references taken at construction.
Imports Mindjet.MindManager.Interop

Friend Class clsMarker

    Private o__Map As clsMap = Nothing
    Private o__MarkerGroup As clsMarkerGroup = Nothing
    Private i__Index As Integer = 0
    Private b__IsTaskCompleteMarker As Boolean = False
    ''' <summary>
    ''' Set only for fill or font color markers built with neither a MapMarker nor an ARGB value.
    ''' Such a marker matches any topic that has that color set, never matches a signature, and is
    ''' skipped by SetMarker, RemoveMarker and Sign.
    ''' </summary>
    Private b__IsCatchall As Boolean = False
    ''' <summary>
    ''' Starts True. The constructor clears it for task-percentage markers and for markers whose
    ''' first two condition keywords are task and complete.
    ''' </summary>
    Private b__IsHideable As Boolean = True
    Private e__Type As MmMapMarkerGroupType
    Private b__IsMutex As Boolean = False
    Private s__FullName As String = f_GetMessage(80) '2011/09/07
    ''' <summary>
    ''' The constructor passes s__Name to AutoMarkers.f_ConfigureAutoMarker together with the full
    ''' name, so any other value comes from that call.
    ''' </summary>
    Private s__Name As String = f_GetMessage(80) '2011/09/07
    ''' <summary>
    ''' Any mode other than amt_None flags the group as having auto markers and enables
    ''' GetAutoMarker. On a primary topic, amt_CreateOnly markers are left out of Sign.
    ''' </summary>
    Friend Enum enumAutoMarkerType
        amt_None = 0
        amt_CreateOnly = 1
        amt_CreateRemove = 2
    End Enum
    Private e__AutoMarkerType As enumAutoMarkerType = enumAutoMarkerType.amt_None
    ''' <summary>
    ''' Filled by f_ConfigureAutoMarker in the constructor. Elements 0 and 1 decide hideability,
    ''' GetAutoMarker evaluates them against a topic, and Dump joins their non-empty string values.
    ''' </summary>
    Private v__ConditionFields As AutoMarkers.structConditionField()
    ''' <summary>
    ''' Copied from the group at construction. The Signature property puts it in front of
    ''' s__Signature unless told not to.
    ''' </summary>
    Private s__ParentSig As String = ""
    ''' <summary>
    ''' Starts empty and is built by appending signed pieces chosen by the group type in the
    ''' constructor.
    ''' </summary>
    Private s__Signature As String = ""

    ''' <summary>
    ''' Stays stock with no stock icon unless an icon-group marker is built from a MapMarker.
    ''' </summary>
    Private e__IconType As MmIconType = MmIconType.mmIconTypeStock
    Private e__StockIcon As MmStockIcon = MmStockIcon.mmIconNone

    ''' <summary>
    ''' p_SetImage stores a key only for mit_MyResources. A custom-icon marker is drawn through the
    ''' CustomIcon property instead.
    ''' </summary>
    Friend Enum enumMarkerImageType
        mit_None = 0
        mit_MyResources = 1
        mit_CustomIcon = 2
    End Enum
    Private e__ImageType As enumMarkerImageType = enumMarkerImageType.mit_None
    Private s__ImageKey As String = ""

    Private o__CustomIcon As clsCustomIcon = Nothing

    Private s__Label As String = ""
    ''' <summary>
    ''' Set only for fill and font color groups and stays 0 for every other type. HasColor,
    ''' ModifyBitmap and SetMarker use it.
    ''' </summary>
    Private i__ARGBValue As Integer = 0

    ''' <summary>
    ''' Records the image type and, for resource images only, cleans the icon name into ImageKey.
    ''' For mit_CustomIcon the key keeps its previous value, which is empty during construction.
    ''' </summary>
    Private Sub p_SetImage(ByVal e_ImageType As enumMarkerImageType, ByVal s_IconName As String)

        e__ImageType = e_ImageType
        Select Case e__ImageType
            Case enumMarkerImageType.mit_MyResources
                s__ImageKey = f_CleanImageName(s_IconName)

        End Select
    End Sub

    ''' <summary>
    ''' Clears only the references. Index, signature, label, color and flags stay readable
    ''' afterwards.
    ''' </summary>
    Friend Sub Destroy()

        o__Map = Nothing
        o__MarkerGroup = Nothing
        o__CustomIcon = Nothing

    End Sub

    ''' <summary>
    ''' o_MarkerGroup is dereferenced at once, so it must be non-null. s_Name is used only without
    ''' m_Marker, and the default i_ARGBValue of -9999 means no color was given.
    ''' </summary>
    Friend Sub New(ByVal o_Map As clsMap, _
                    ByVal i_Index As Integer, _
                    ByVal o_MarkerGroup As clsMarkerGroup, _
                    ByVal m_Marker As MapMarker, _
                    Optional ByVal s_Name As String = "", _
                    Optional ByVal i_ARGBValue As Integer = -9999)

        o__Map = o_Map
        i__Index = i_Index
        o__MarkerGroup = o_MarkerGroup
        e__Type = o__MarkerGroup.Type
        b__IsMutex = o__MarkerGroup.IsMutex
        s__ParentSig = o__MarkerGroup.Signature

        ' Name precedence is the MapMarker label, then a non-empty s_Name, then message 80.
        If Not m_Marker Is Nothing Then
            s__FullName = m_Marker.Label
        ElseIf s_Name.Length > 0 Then
            s__FullName = s_Name
        Else
            s__FullName = f_GetMessage(80) '2011/09/07
        End If

        ' Must run before the hideability step, which reads the condition fields this call fills.
        e__AutoMarkerType = AutoMarkers.f_ConfigureAutoMarker(s__FullName, s__Name, v__ConditionFields)
        If e__AutoMarkerType <> enumAutoMarkerType.amt_None Then
            o__MarkerGroup.HasAutoMarkers = True
        End If

        ' Task-percentage markers are never hideable. Otherwise a marker is hideable unless its
        ' first keyword is task and its second is complete.
        Select Case e__Type
            Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPercentage '2009/01/28
                b__IsHideable = False
            Case Else
                Select Case v__ConditionFields(0).e_Keyword
                    Case AutoMarkers.enumAutoMarkerKeyword.amk_Task
                        Select Case v__ConditionFields(1).e_Keyword
                            Case AutoMarkers.enumAutoMarkerKeyword.amk_Complete
                                b__IsHideable = False
                            Case Else
                                b__IsHideable = True
                        End Select
                    Case Else
                        b__IsHideable = True
                End Select
        End Select

        ' Each branch appends the pieces that identify this marker inside its group: an index, a
        ' label, an icon or a color.
        Select Case e__Type
            Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPriority, _
                MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPercentage
                ' Priority and percentage markers are identified by their position in the group,
                ' and the image name is derived from the same index.
                s__Signature = s__Signature & f_SignWithInteger(i__Index)
                Select Case e__Type
                    Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPriority
                        p_SetImage(enumMarkerImageType.mit_MyResources, _
                                        f_IndexToPriorityName(i__Index))
                    Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPercentage
                        p_SetImage(enumMarkerImageType.mit_MyResources, _
                                        f_IndexToPercentCompleteName(i__Index))
                        ' The index that maps to 100 percent marks this as the task-complete
                        ' marker and registers it on the group's marker set. A later marker doing
                        ' the same replaces it there.
                        If f_IndexToPercentCompleteValue(i__Index) = 100 Then
                            b__IsTaskCompleteMarker = True
                            o__MarkerGroup.MapMarkerSet.TaskCompleteMarker = Me
                        End If
                End Select
            Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTextMarker, _
                MmMapMarkerGroupType.mmMapMarkerGroupTypeTag, _
                MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel, _
                MmMapMarkerGroupType.mmMapMarkerGroupTypeResource
                ' Text-like groups use the full name as the label. Two markers with the same text
                ' in one group therefore get the same signature.
                s__Label = s__FullName
                s__Signature = s__Signature & f_SignWithString(s__Label)
                Select Case e__Type
                    Case MmMapMarkerGroupType.mmMapMarkerGroupTypeResource
                        p_SetImage(enumMarkerImageType.mit_MyResources, "resource_16")
                    Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTextMarker, _
                        MmMapMarkerGroupType.mmMapMarkerGroupTypeTag '2012/03/06 added LabelText.
                        p_SetImage(enumMarkerImageType.mit_MyResources, "label_16")
                    Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel
                        p_SetImage(enumMarkerImageType.mit_MyResources, "label_16")
                End Select
            Case MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon, _
                MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon
                If Not m_Marker Is Nothing Then
                    e__IconType = m_Marker.Icon.Type
                End If
                ' Without a MapMarker the icon type stays stock, so this signs stock type followed
                ' by mmIconNone.
                s__Signature = s__Signature & f_SignWithInteger(DirectCast(e__IconType, Integer))
                Select Case e__IconType
                    Case MmIconType.mmIconTypeStock
                        If Not m_Marker Is Nothing Then
                            e__StockIcon = m_Marker.Icon.StockIcon
                            p_SetImage(enumMarkerImageType.mit_MyResources, m_Marker.Icon.Name)
                        End If
                        s__Signature = s__Signature & f_SignWithInteger(DirectCast(e__StockIcon, Integer))
                    Case Else
                        ' Every non-stock icon type is signed as mmIconTypeCustom, not as its own
                        ' value.
                        s__Signature = s__Signature & _
                                        f_SignWithInteger(DirectCast(MmIconType.mmIconTypeCustom, Integer))
                        If Not m_Marker Is Nothing Then
                            ' The custom icon object is looked up in the map's collection by the
                            ' MapMarker's custom icon signature, and its CleanSig goes into the
                            ' signature.
                            o__CustomIcon = _
                                    o__Map.CustomIcons.Item(m_Marker.Icon.CustomIconSignature)
                            p_SetImage(enumMarkerImageType.mit_CustomIcon, _
                                        m_Marker.Icon.CustomIconSignature)
                            s__Signature = s__Signature & f_SignWithString(o__CustomIcon.CleanSig)
                        End If
                End Select
            Case MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor, _
                MmMapMarkerGroupType.mmMapMarkerGroupTypeFontColor
                ' With no MapMarker and no color the marker becomes a catchall and its color stays
                ' 0. With a MapMarker but no color it takes the marker's color. An explicit
                ' i_ARGBValue wins even when a MapMarker is passed.
                If (m_Marker Is Nothing) And (i_ARGBValue = -9999) Then
                    b__IsCatchall = True
                ElseIf i_ARGBValue = -9999 Then
                    i__ARGBValue = m_Marker.Color.Value
                Else
                    i__ARGBValue = i_ARGBValue
                End If

                ' The color is signed as an integer and that result is signed again as a string. A
                ' catchall signs 0 here, but HasSignatureOf still rejects it.
                s__Signature = s__Signature & f_SignWithString(f_SignWithInteger(i__ARGBValue))
                Select Case e__Type
                    Case MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor
                        p_SetImage(enumMarkerImageType.mit_MyResources, "fillcolor_16")
                    Case MmMapMarkerGroupType.mmMapMarkerGroupTypeFontColor
                        p_SetImage(enumMarkerImageType.mit_MyResources, "fontcolor_16")
                End Select
        End Select

    End Sub

    Friend ReadOnly Property Index() As Integer
        Get
            Return i__Index
        End Get
    End Property

    ''' <summary>
    ''' By default the group signature is prefixed, so equal label or color pieces in different
    ''' groups still give different signatures.
    ''' </summary>
    Friend ReadOnly Property Signature(Optional ByVal b_IncludeParent As Boolean = True) As String
        Get
            Signature = s__Signature
            If b_IncludeParent Then Signature = s__ParentSig & Signature

        End Get
    End Property

    Friend Function HasSignatureOf(ByVal s_Signature As String) As Boolean

        ' A catchall never matches. Otherwise the argument must equal the full signature including
        ' the parent part.
        HasSignatureOf = Not b__IsCatchall And s_Signature = Signature(True)

    End Function

    Friend Function HasColor(ByVal i_ARGBValue As Integer) As Boolean

        ' Exact integer comparison. Non-color markers hold 0 and so match only 0.
        HasColor = i_ARGBValue = i__ARGBValue

    End Function

    Friend ReadOnly Property FullName() As String
        Get
            Return s__FullName
        End Get
    End Property

    Friend ReadOnly Property Name() As String
        Get
            Return s__Name
        End Get
    End Property

    Friend ReadOnly Property IsCatchall() As Boolean
        Get
            Return b__IsCatchall
        End Get
    End Property

    Friend ReadOnly Property IsTaskCompleteMarker() As Boolean
        Get
            Return b__IsTaskCompleteMarker
        End Get
    End Property

    Friend ReadOnly Property IsHideable() As Boolean
        Get
            Return b__IsHideable
        End Get
    End Property

    Friend ReadOnly Property ImageType() As enumMarkerImageType
        Get
            Return e__ImageType
        End Get
    End Property

    Friend ReadOnly Property ImageKey() As String
        Get
            Return s__ImageKey
        End Get
    End Property

    Friend ReadOnly Property CustomIcon() As clsCustomIcon
        Get
            Return o__CustomIcon
        End Get
    End Property

    ''' <summary>
    ''' Passes the bitmap and this marker's color to f_ModifyBitmap and returns its result.
    ''' </summary>
    Friend Function ModifyBitmap(ByVal o_Bitmap As System.Drawing.Bitmap) As Boolean

        ModifyBitmap = f_ModifyBitmap(o_Bitmap, i__ARGBValue)

    End Function

    ''' <summary>
    ''' Returns i__Index when the topic currently carries this marker, otherwise N_NoIndex. In
    ''' legend mode every branch except custom icons exits at once, and any exception also yields
    ''' N_NoIndex.
    ''' </summary>
    Friend Function GetPhysicalMarker(ByVal o_Topic As clsTopicWrapper, _
                                    ByVal b_IsLegend As Boolean) As Integer

        GetPhysicalMarker = N_NoIndex
        With o_Topic
            Try
                Select Case e__Type

                    Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPriority
                        If b_IsLegend Then Exit Select
                        If .HasPriority Then
                            ' The topic's priority enum is turned into an index and compared with
                            ' this marker's index, not compared as an enum.
                            If f_PriorityEnumToIndex(.Priority) = i__Index Then
                                GetPhysicalMarker = i__Index
                            End If
                        End If
                    Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPercentage '2009/01/28
                        If b_IsLegend Then Exit Select
                        If .HasPercentComplete Then
                            If f_PercentCompleteValueToIndex(.PercentComplete) = i__Index Then
                                GetPhysicalMarker = i__Index
                            End If
                        End If

                    Case MmMapMarkerGroupType.mmMapMarkerGroupTypeResource '2009/10/30
                        If b_IsLegend Then Exit Select
                        ' The resource list is searched for this marker's label.
                        If f_ResourceContains(.Resources, s__Label) Then
                            GetPhysicalMarker = i__Index
                        End If

                    Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTag, MmMapMarkerGroupType.mmMapMarkerGroupTypeTextMarker '2012/03/06 added LabelText.
                        If b_IsLegend Then Exit Select
                        If .TextLabels.ContainsTextLabel(s__Label) Then
                            GetPhysicalMarker = i__Index
                        End If

                    Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel '2009/10/08
                        'NOTE: The categories group is not truly mutually-exclusive at present.
                        If b_IsLegend Then Exit Select
                        ' Categories are searched the same way resources are.
                        If f_ResourceContains(.Categories, s__Label) Then  '2010/03/19
                            GetPhysicalMarker = i__Index
                        End If

                    Case MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon, _
                            MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon
                        Select Case e__IconType

                            Case MmIconType.mmIconTypeStock
                                If b_IsLegend Then Exit Select
                                If .ContainsStockIcon(e__StockIcon) Then
                                    GetPhysicalMarker = i__Index
                                End If
                            Case MmIconType.mmIconTypeCustom
                                ' A match on the primary signature refreshes the custom icon from
                                ' the topic even in legend mode, but only outside legend mode does
                                ' it count as a match.
                                If .ContainsCustomIcon(o__CustomIcon.PrimarySig) Then
                                    If Not b_IsLegend Then
                                        GetPhysicalMarker = i__Index
                                    End If
                                    o__CustomIcon.Update(.Topic)
                                ElseIf o__CustomIcon.IsLoaded Then
                                    If Not b_IsLegend Then
                                        If .ContainsCustomIcon(o__CustomIcon.SecondarySig) Then
                                            GetPhysicalMarker = i__Index
                                        End If
                                    End If
                                End If
                        End Select

                    Case MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor
                        If b_IsLegend Then Exit Select
                        If .HasFillColor Then
                            ' A catchall matches any topic that has a fill color at all. Otherwise
                            ' the stored ARGB value must be equal.
                            If b__IsCatchall Then
                                GetPhysicalMarker = i__Index
                            ElseIf i__ARGBValue = .FillColorValue Then
                                GetPhysicalMarker = i__Index
                            End If
                        End If
                    Case MmMapMarkerGroupType.mmMapMarkerGroupTypeFontColor
                        If b_IsLegend Then Exit Select
                        If .HasTextColor Then
                            ' The font color branch follows the same catchall rule as fill color.
                            If b__IsCatchall Then
                                GetPhysicalMarker = i__Index
                            ElseIf i__ARGBValue = .TextColorValue Then
                                GetPhysicalMarker = i__Index
                            End If
                        End If
                End Select
            Catch ex As Exception
                GetPhysicalMarker = N_NoIndex
            End Try
        End With

    End Function

    Friend ReadOnly Property AutoMarkerType() As enumAutoMarkerType
        Get
            Return e__AutoMarkerType
        End Get
    End Property

    ''' <summary>
    ''' Returns N_NoIndex for non-auto markers. Otherwise it evaluates the condition fields against
    ''' the topic with the group's type, so o__MarkerGroup must still be set.
    ''' </summary>
    Friend Function GetAutoMarker(ByVal o_Topic As clsTopicWrapper) As Integer

        GetAutoMarker = N_NoIndex
        If AutoMarkerType = enumAutoMarkerType.amt_None Then Exit Function
        If AutoMarkers.f_GetAutoMarkerStatus(v__ConditionFields, o_Topic, o__MarkerGroup.Type) Then
            GetAutoMarker = i__Index
        End If

    End Function

    ''' <summary>
    ''' A catchall has no single value to write, so it exits before touching events.
    ''' </summary>
    Friend Sub SetMarker(ByVal o_Topic As clsTopicWrapper, ByVal b_SuspendEvents As Boolean)

        Dim b_EventsState As Boolean

        If b__IsCatchall Then Exit Sub
        ' Events are suspended around the write, and the previous state is restored afterwards.
        ' Because the Try catches every exception, and traces it as an error, the restore always
        ' runs.
        If b_SuspendEvents Then p_SuspendTopicEvents(b_EventsState)
        Try
            Select Case e__Type

                Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPriority
                    f_WriteTaskPriority(o_Topic.Topic.Task, f_IndexToPriorityEnum(i__Index))
                Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPercentage '2009/01/28
                    f_WriteTaskComplete(o_Topic.Topic.Task, f_IndexToPercentCompleteValue(i__Index))
                Case MmMapMarkerGroupType.mmMapMarkerGroupTypeResource '2009/10/30
                    ' The label is added to the task's existing resource list, and the list is
                    ' reformatted before it is written back.
                    f_WriteTaskResources(o_Topic.Topic.Task, _
                                f_ResourceReformat(f_ResourceAdd(o_Topic.Topic.Task.Resources, s__Label)))
                Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTag, MmMapMarkerGroupType.mmMapMarkerGroupTypeTextMarker '2012/03/06 added LabelText.
                    o_Topic.Topic.TextLabels.AddTextLabel(s__Label, True)
                Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel '2009/10/08
                    ' Categories are written directly on the task after the same add-and-reformat
                    ' step.
                    o_Topic.Topic.Task.Categories = _
                                    f_ResourceReformat(f_ResourceAdd(o_Topic.Topic.Task.Categories, s__Label))
                Case MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon, _
                    MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon

                    Select Case e__IconType

                        Case MmIconType.mmIconTypeStock
                            ' Stock icons are added through the wrapper's default property called
                            ' with False.
                            o_Topic(False).AddStockIcon(e__StockIcon, True)
                        Case MmIconType.mmIconTypeCustom
                            ' A custom icon is added from its path only when it is loaded.
                            ' Otherwise nothing is written and no error is traced.
                            If o__CustomIcon.IsLoaded Then
                                o_Topic(False).AddCustomIcon(o__CustomIcon.Path, True)
                            End If
                    End Select
                Case MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor
                    ' Writes the stored ARGB value directly, and for a non-catchall that value is
                    ' the one used in the signature.
                    o_Topic.Topic.FillColor.Value = i__ARGBValue
                Case MmMapMarkerGroupType.mmMapMarkerGroupTypeFontColor
                    o_Topic.Topic.TextColor.Value = i__ARGBValue
            End Select

        Catch ex As Exception
            p_Trace(clsTracePane.enumTraceLevel.trl_ERROR, "Error while setting marker " & f_Quote(s__Label) & ": " & ex.Message)
        End Try
        If b_SuspendEvents Then p_RestoreTopicEvents(b_EventsState)

    End Sub

    ''' <summary>
    ''' Mirrors SetMarker: priority goes to none, percentage to -1, colors to automatic, and labels
    ''' are removed from their lists. Errors go to p_HandleError, after which events are restored.
    ''' </summary>
    Friend Sub RemoveMarker(ByVal o_Topic As clsTopicWrapper, ByVal b_SuspendEvents As Boolean)

        Dim b_EventsState As Boolean

        If b__IsCatchall Then Exit Sub
        If b_SuspendEvents Then p_SuspendTopicEvents(b_EventsState)
        Try
            Select Case e__Type

                Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPriority
                    f_WriteTaskPriority(o_Topic.Topic.Task, _
                                        MmTaskPriority.mmTaskPriorityNone)

                Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPercentage '2009/01/28
                    f_WriteTaskComplete(o_Topic.Topic.Task, -1)

                Case MmMapMarkerGroupType.mmMapMarkerGroupTypeResource '2009/10/30
                    f_WriteTaskResources(o_Topic.Topic.Task, _
                                f_ResourceReformat(f_ResourceRemove(o_Topic.Topic.Task.Resources, s__Label)))
                Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTag, MmMapMarkerGroupType.mmMapMarkerGroupTypeTextMarker '2012/03/06 added LabelText.
                    o_Topic.Topic.TextLabels.RemoveTextLabel(s__Label)
                Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel '2009/10/08
                    o_Topic.Topic.Task.Categories = _
                                    f_ResourceReformat(f_ResourceRemove(o_Topic.Topic.Task.Categories, s__Label))
                Case MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon, _
                    MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon
                    Select Case e__IconType

                        Case MmIconType.mmIconTypeStock
                            o_Topic(False).RemoveStockIcon(e__StockIcon)
                        Case MmIconType.mmIconTypeCustom
                            ' Both custom signatures are removed, the secondary one only when the
                            ' icon is loaded, matching what GetPhysicalMarker accepts.
                            o_Topic(False).RemoveCustomIcon(o__CustomIcon.PrimarySig)
                            If o__CustomIcon.IsLoaded Then
                                o_Topic(False).RemoveCustomIcon(o__CustomIcon.SecondarySig)
                            End If
                    End Select
                Case MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor
                    o_Topic.Topic.FillColor.SetAutomatic()
                Case MmMapMarkerGroupType.mmMapMarkerGroupTypeFontColor
                    o_Topic.Topic.TextColor.SetAutomatic()
            End Select
        Catch ex As Exception
            p_HandleError("In clsMarker.RemoveMarker", "", ex)
        End Try
        If b_SuspendEvents Then p_RestoreTopicEvents(b_EventsState)
    End Sub

    ''' <summary>
    ''' Catchalls never sign, and amt_CreateOnly markers do not sign for the primary topic. For
    ''' example, a primary topic with amt_CreateRemove signs with the flag True, while a non-primary
    ''' topic with amt_CreateOnly signs with the flag False.
    ''' </summary>
    Friend Sub Sign(ByVal o_SigList As clsSignatureList, _
                    ByVal b_IsPrimaryTopic As Boolean)

        If Not b__IsCatchall Then
            If Not b_IsPrimaryTopic Or AutoMarkerType <> enumAutoMarkerType.amt_CreateOnly Then
                ' Mutex groups without a custom icon use Update with the parent signature. Every
                ' other marker is passed to Add.
                If b__IsMutex And o__CustomIcon Is Nothing Then
                    o_SigList.Update(Signature, _
                                    b_IsPrimaryTopic And AutoMarkerType <> enumAutoMarkerType.amt_None, _
                                    s__ParentSig)
                Else
                    o_SigList.Add(Signature, _
                                    b_IsPrimaryTopic And AutoMarkerType <> enumAutoMarkerType.amt_None)
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds one line of text: the prefix, names, joined keywords and image key, then a part that
    ''' depends on the type, then the full signature.
    ''' </summary>
    Friend Function Dump(ByVal s_Prefix As String, _
                            ByVal b_Extended As Boolean) As String

        Dim s_Keywords As String = ""

        Dump = s_Prefix
        s_Keywords = ""
        ' The non-empty string values of the condition fields are joined with colons. For example,
        ' the values task and complete give task:complete.
        For Each v_ConditionField As AutoMarkers.structConditionField In v__ConditionFields
            If v_ConditionField.s_StringValue.Length > 0 Then
                If s_Keywords.Length > 0 Then s_Keywords = s_Keywords & ":"
                s_Keywords = s_Keywords & v_ConditionField.s_StringValue
            End If
        Next
        Dump = Dump & f_Format(" FullName=%1% Name=%2% AutoKeyword= %3% ImageKey=%4% ", _
                                f_Quote(FullName), _
                                f_Quote(Name), _
                                f_Quote(s_Keywords), _
                                f_Quote(ImageKey))
        ' Types not listed here are reported by name instead of being described.
        Select Case e__Type
            Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPriority
                Dump = Dump & f_Format("Priority=%1% ", _
                                        f_IndexToPriorityEnum(i__Index).ToString)
            Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPercentage
                Dump = Dump & f_Format("PercentComplete=%1%% ", _
                                        f_IndexToPercentCompleteValue(i__Index).ToString)
            Case MmMapMarkerGroupType.mmMapMarkerGroupTypeResource
                Dump = Dump & f_Format("Resource=%1% ", _
                                         f_Quote(s__Label))
            Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTag, MmMapMarkerGroupType.mmMapMarkerGroupTypeTextMarker '2012/03/06 added LabelText.
                Dump = Dump & f_Format("Label=%1% ", _
                                         f_Quote(s__Label))
            Case MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel
                Dump = Dump & f_Format("Category=%1% ", _
                                         f_Quote(s__Label))
            Case MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon, _
                MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon
                Select Case e__IconType
                    Case MmIconType.mmIconTypeStock
                        Dump = Dump & f_Format("%1%/%2% ", _
                                                f_Quote(e__IconType.ToString, "mmIconType"), _
                                                f_Quote(e__StockIcon.ToString, "mmStockIcon"))
                    Case MmIconType.mmIconTypeCustom
                        Dump = Dump & f_Format("%1% IconSig=%2% ", _
                                                f_Quote(e__IconType.ToString, "mmIconType"), _
                                                f_Quote(o__CustomIcon.PrimarySig))
                End Select
            Case MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor, _
                MmMapMarkerGroupType.mmMapMarkerGroupTypeFontColor
                Dump = Dump & f_Format("ARGB=%1%:%2%:%3%:%4% ", _
                                        f_SignWithInteger(i__ARGBValue))
            Case Else
                Dump = Dump & f_Format("Unhandled type = %1%", e__Type.ToString) '2011/09/07
        End Select

        ' Uses the full signature, including the parent group's part.
        Dump = Dump & f_Format("Signature=%1%", f_Quote(Signature))

    End Function
End Class

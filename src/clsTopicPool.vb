Imports MM = Mindjet.MindManager.Interop

''' <summary>
''' Keeps an ever-growing array of topic pairs, A and B,
''' for use when identifying moved topic B and assigning A's
''' markers to B IF A gets moved together with B
''' </summary>
''' <remarks>This is not real time-based control because
''' the idle event gets flagged before the one for topic move
''' events, so if we have more than one lone topic A deleted
''' before the map processes it, we may have trouble keeping track.
''' clsTopicPool ensures that we can ever again retrieve a lone 
''' topic A for which we have catalogued a topic B by using control
''' that does not rely on time.</remarks>
Friend Class clsTopicPool
#Region "DOM"
#End Region
#Region "Implementation"
    '------------------------------------------------------------------------
    '   Implementation
    '------------------------------------------------------------------------

    Private Const N_AllocSize As Integer = 10
    '  Max # of times we return a given primary topic, assuming others are there
    Private Const N_MaxRetrievals As Integer = 10

    ''' <summary>
    ''' A slot is free when m_PrimaryObject is Nothing, and i__Count tracks the occupied slots.
    ''' </summary>
    Private o__Items() As structTopicPair
    Private i__Slots As Integer = 0
    Private i__Count As Integer = 0
    '  Serial # assigned as entires are added to the list
    Private k__Serial As Long = 1
    '  If our structure list exceedds this count, we trim down to this count
    Private k__Keep As Long = 0

    ''' <summary>
    ''' A later Add regrows the array from zero slots, because i__Count is then not less than
    ''' i__Slots.
    ''' </summary>
    Friend Sub Destroy()
        '---  garbage collection
        Me.RemoveAll()
        '  We leave k__Keep alone in case this object is re-used
        o__Items = Nothing
        i__Slots = 0
    End Sub

    ''' <summary>
    ''' k_Keep sets the trim window; 0 or less disables trimming.
    ''' </summary>
    Friend Sub New(ByVal k_Keep As Long)
        k__Keep = k_Keep
        i__Slots = N_AllocSize
        ReDim o__Items(i__Slots - 1)
        Me.RemoveAll()
    End Sub

    Friend Sub Add(ByVal m_PrimaryObject As MM.DocumentObject, ByVal m_PrimaryTopic As MM.Topic, _
                        Optional ByVal m_SecondaryTopicA As MM.Topic = Nothing, _
                        Optional ByVal m_SecondaryTopicB As MM.Topic = Nothing)

        Dim i_Ptr As Integer

        '---  Catch illegal calls
        If m_PrimaryTopic IsNot Nothing Then
            ' A supplied topic overrides m_PrimaryObject. If both are Nothing, the call is
            ' ignored.
            m_PrimaryObject = m_PrimaryTopic
        End If
        If m_PrimaryObject IsNot Nothing Then
            ' An existing entry for this primary is left unchanged, including its secondary topics
            ' and serial.
            i_Ptr = f_ContainsPrimary(m_PrimaryObject)
            If i_Ptr < 0 Then
                i_Ptr = f_FirstFree()
                With o__Items(i_Ptr)
                    .m_PrimaryObject = m_PrimaryObject
                    .m_SecondaryTopicA = m_SecondaryTopicA
                    .m_SecondaryTopicB = m_SecondaryTopicB
                    .i_Retrievals = 0
                    '---  Number the structure    
                    .k_Serial = k__Serial
                    k__Serial += 1
                End With

                i__Count += 1
                ' Trimming starts once live entries exceed twice k__Keep. Example: with k__Keep =
                ' 5, the 11th add (serial 11, k__Serial then 12) drops serials below 7 and keeps 7
                ' to 11.
                If i__Count > CInt(2 * k__Keep) Then
                    KeepLatest()
                End If

            End If
        End If
    End Sub

    Friend ReadOnly Property Count() As Integer
        Get
            Return i__Count
        End Get
    End Property

    Friend Function ContainsPrimary(ByVal m_PrimaryItem As MM.DocumentObject) As Boolean
        Return f_ContainsPrimary(m_PrimaryItem) >= 0
    End Function

    Friend Sub Remove(ByVal m_PrimaryItem As MM.DocumentObject)

        Dim i_Ptr As Integer

        i_Ptr = f_ContainsPrimary(m_PrimaryItem)
        If i_Ptr >= 0 Then
            p_Remove(i_Ptr)
        End If
    End Sub

    ''' <summary>
    ''' The array is sized to i__Count but only the returned number of leading elements is filled.
    ''' Returns Nothing and 0 when the pool is empty.
    ''' </summary>
    Friend Function PrimaryTopics(ByRef m_Topics() As MM.Topic) As Integer

        Dim i_Ptr As Integer
        Dim i_Count As Integer = 0
        Dim m_Topic As MM.Topic

        '---  Check for no entries at all
        If i__Count = 0 Then
            m_Topics = Nothing
            Return 0
        End If

        '---  Create a temp array to return results
        ReDim m_Topics(i__Count - 1)

        '---  Copy the primary topics, remove items out of scope
        For i_Ptr = 0 To i__Slots - 1
            With o__Items(i_Ptr)
                If .m_PrimaryObject IsNot Nothing Then
                    ' Entries whose primary object is not a topic are neither returned nor
                    ' removed.
                    If .m_PrimaryObject.Type = MM.MmDocumentObjectType.mmDocumentObjectTopic Then
                        m_Topic = .m_PrimaryObject
                        If Utilities.f_IsTopicInScope(m_Topic) And .i_Retrievals < N_MaxRetrievals Then
                            '---  Valid primary topic reference, return it
                            m_Topics(i_Count) = m_Topic
                            i_Count += 1
                            ' Each entry is returned at most N_MaxRetrievals times and is removed
                            ' on the next call after that, or as soon as its topic is out of
                            ' scope.
                            .i_Retrievals += 1
                        Else
                            '---  Signal this item for maintenance
                            p_Remove(i_Ptr)
                        End If
                    End If
                End If
            End With
        Next i_Ptr

        '---  Garbage collection
        m_Topic = Nothing

        '---  Done
        Return i_Count

    End Function

    ''' <summary>
    ''' Returns Nothing both when the primary is unknown and when no secondary topic was recorded.
    ''' </summary>
    Friend Function SecondaryTopicA(ByVal m_PrimaryObject As MM.DocumentObject) As MM.Topic

        Dim i_Ptr As Integer
        i_Ptr = f_ContainsPrimary(m_PrimaryObject)

        If i_Ptr < 0 Then
            Return Nothing
        Else
            Return o__Items(i_Ptr).m_SecondaryTopicA
        End If

    End Function

    Friend Function SecondaryTopicB(ByVal m_PrimaryObject As MM.DocumentObject) As MM.Topic

        Dim i_Ptr As Integer
        i_Ptr = f_ContainsPrimary(m_PrimaryObject)

        If i_Ptr < 0 Then
            Return Nothing
        Else
            Return o__Items(i_Ptr).m_SecondaryTopicB
        End If

    End Function

    ''' <summary>
    ''' A free slot exists only when i__Count is below i__Slots. Otherwise the array grows by
    ''' N_AllocSize. Example: 10 full slots grow to 20, and slot 10 is returned.
    ''' </summary>
    Private Function f_FirstFree() As Integer

        Dim i_Ptr As Integer
        Dim i_Slot As Integer = -1

        If i__Count < i__Slots Then
            '---  We have room to work with
            For i_Ptr = 0 To i__Slots - 1
                If o__Items(i_Ptr).m_PrimaryObject Is Nothing Then
                    '---  Found a free slot
                    i_Slot = i_Ptr
                    Exit For
                End If
            Next i_Ptr
        Else

            '---  Request additional space
            i_Slot = i__Slots
            i__Slots += N_AllocSize
            ReDim Preserve o__Items(i__Slots - 1)
            For i_Ptr = i_Slot To i__Slots - 1
                p_Clear(i_Ptr)
            Next i_Ptr

        End If

        '---  Done
        Return i_Slot

    End Function

    Private Function f_ContainsPrimary(ByVal m_PrimaryObject As MM.DocumentObject) As Integer

        '  Returns the index to the requested item,
        '  or -1 if the given item is not present

        Dim i_Ptr As Integer
        Dim i_HitPtr As Integer

        '---  Locate the given item
        i_HitPtr = -1
        If m_PrimaryObject IsNot Nothing Then
            For i_Ptr = 0 To i__Slots - 1
                ' Reference comparison; a Nothing argument returns -1 without scanning, so free
                ' slots never match.
                If m_PrimaryObject Is o__Items(i_Ptr).m_PrimaryObject Then
                    i_HitPtr = i_Ptr
                    Exit For
                End If
            Next i_Ptr
        End If

        '---  Done
        Return i_HitPtr

    End Function

    ''' <summary>
    ''' Drops entries whose serial is more than k__Keep below the next serial to be assigned,
    ''' whatever their retrieval count.
    ''' </summary>
    Friend Sub KeepLatest()

        '  SAdly, we have given up on the delta serial approach because
        '  some session causes it to get messed up.  So we just determine the total
        '  current serial # and remove anything more than k__Keep back.

        Dim i_Ptr As Integer

        '---  Sanity
        If k__Keep <= 0 Then
            '---  Nothing to do
        Else

            '---  Chuck out structures that are too old
            For i_Ptr = 0 To i__Slots - 1

                '---  Only interested in slots in use
                If o__Items(i_Ptr).m_PrimaryObject Is Nothing Then
                    '---  Slot is unused
                Else
                    '---  Chuck out if old
                    If o__Items(i_Ptr).k_Serial < k__Serial - k__Keep Then
                        '---  This one is getting the boot
                        p_Remove(i_Ptr)
                    End If

                End If

            Next i_Ptr

        End If

    End Sub

    ''' <summary>
    ''' k__Serial is not reset, so serials stay increasing across RemoveAll.
    ''' </summary>
    Friend Sub RemoveAll()

        '  This method leaves i__Slots and the array o__Items() intact

        Dim i_Ptr As Integer

        For i_Ptr = 0 To i__Slots - 1
            p_Clear(i_Ptr)
        Next i_Ptr

        '---  Done
        i__Count = 0
    End Sub

    Private Sub p_Clear(ByVal i_Index As Integer)

        With o__Items(i_Index)
            .m_PrimaryObject = Nothing
            .m_SecondaryTopicA = Nothing
            .m_SecondaryTopicB = Nothing
            .k_Serial = 0
            .i_Retrievals = 0
        End With

    End Sub

    ''' <summary>
    ''' Must only be called on an occupied slot, because i__Count is decremented unconditionally.
    ''' </summary>
    Private Sub p_Remove(ByVal i_Index As Integer)

        p_Clear(i_Index)
        i__Count -= 1

    End Sub

    Friend Function Dump(ByVal s_Caption As String) As String

        Dim i_Ptr As Integer
        Dim s_Line As String = ""

        '---  Heading
        s_Line = Commons.f_Format("clsTopicPool:%1%%n%Size=%2%  Used count=%3%  Keep=%4%", _
                                 s_Caption, i__Slots.ToString, i__Count.ToString, k__Keep.ToString)

        '---  Retrieve data
        For i_Ptr = 0 To i__Slots - 1
            With o__Items(i_Ptr)
                If .m_PrimaryObject Is Nothing Then
                    '---  No primary topic recorded in this field
                Else
                    '  %1%  = Index into table
                    '  %2%  = Object type
                    '  %3%  = Retrievals
                    '  %4%  = Serial
                    '  %5% - %9% Filler
                    s_Line += Commons.f_Format("%n%[%1%] PrimaryObjectType=<%2%> Retrievals=<%3%> Serial=%4%", _
                                    i_Ptr.ToString, .m_PrimaryObject.Type.ToString, .i_Retrievals.ToString, .k_Serial.ToString)

                    If .m_SecondaryTopicA IsNot Nothing Then s_Line += Commons.f_Format(" SecondaryTopicA defined")
                    If .m_SecondaryTopicB IsNot Nothing Then s_Line += Commons.f_Format(" SecondaryTopicB defined")

                End If
            End With

        Next i_Ptr

        '---  Done
        Return s_Line

    End Function

    ''' <summary>
    ''' This is a value type, so changes must go through the array element, as the With blocks do.
    ''' Edits to a copied local would be lost.
    ''' </summary>
    Public Structure structTopicPair
        Public m_PrimaryObject As MM.DocumentObject
        Public m_SecondaryTopicA As MM.Topic
        Public m_SecondaryTopicB As MM.Topic
        Public i_Retrievals As Integer
        Public k_Serial As Long
    End Structure

#End Region

End Class

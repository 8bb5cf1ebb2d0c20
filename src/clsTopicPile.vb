Imports MM = Mindjet.MindManager.Interop

''' <summary>
''' Maintains an list of topics without duplicats
''' </summary>
Friend Class clsTopicPile
#Region "Implementation"
    '------------------------------------------------------------------------
    '   Implementation
    '------------------------------------------------------------------------

    ''' <summary>The actual array of topics, which may contain empty slots between entries with contents</summary>
    Private m__Topics() As MM.Topic

    ''' <summary>The highest index reached during maintanance; this merely denotes the upper limit when enumerating the array and does not necessarily mark the upper bound of the array with entries</summary>
    Private i__Alloc As Integer = 0

#End Region
#Region "Implementation"
    '------------------------------------------------------------------------
    '   Implementation
    '------------------------------------------------------------------------

    Friend Sub New()
        ' With i__Alloc at 0 the clearing loop does nothing, so a new pile starts with no array at
        ' all and the first Add creates it.
        RemoveAll()
    End Sub

    ''' <summary>
    ''' Matching is by object reference, so a different Topic object for the same map topic is not
    ''' found and nothing is removed.
    ''' </summary>
    Friend Sub Remove(ByVal m_Topic As MM.Topic)

        '---  Locate the given item
        Dim i_Ptr As Integer = f_Contains(m_Topic)

        If i_Ptr >= 0 Then f_Remove(i_Ptr)

    End Sub

    Friend Sub RemoveAll()

        Dim i_Ptr As Integer

        '---  Remove all items
        For i_Ptr = 0 To i__Alloc - 1
            f_Remove(i_Ptr)
        Next i_Ptr

        '---  Wipe the array
        m__Topics = Nothing
        i__Alloc = 0

    End Sub

    ''' <summary>
    ''' The slot is left empty rather than compacted, and i__Alloc never shrinks, so later Adds
    ''' reuse the gap before growing the array.
    ''' </summary>
    Private Sub f_Remove(ByVal i_Index As Integer)

        '---  Remove the item at index, if it exists
        If i_Index >= 0 Then
            If m__Topics(i_Index) IsNot Nothing Then
                m__Topics(i_Index) = Nothing
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns 1 when the topic was added and 0 when that same object was already in the pile.
    ''' </summary>
    Friend Function Add(ByVal m_Topic As MM.Topic) As Integer

        Dim i_Count As Integer = 0

        '---  Locate an empty slot
        If f_Contains(m_Topic) < 0 Then

            Dim i_Ptr As Integer = f_NextFree()

            '---  Set the value at that location
            m__Topics(i_Ptr) = m_Topic

            '---  Compute the count
            i_Count += 1

        End If

        '---  Done
        Return i_Count

    End Function

    ''' <summary>
    ''' Reuses the lowest empty slot, otherwise grows the array by one. Example: i__Alloc = 3 with
    ''' all slots filled gives bounds 0..3, returns 3 and leaves i__Alloc = 4.
    ''' </summary>
    Private Function f_NextFree() As Integer

        '  Find the next slot that's not occupied.

        Dim i_FreePtr As Integer = -1
        Dim i_Ptr As Integer

        '---  Try to find a free slot
        For i_Ptr = 0 To i__Alloc - 1
            If m__Topics(i_Ptr) Is Nothing Then
                i_FreePtr = i_Ptr
                Exit For
            End If
        Next i_Ptr

        '---  Do we have a hit?
        If i_FreePtr < 0 Then

            '---  No, need to expand array
            ReDim Preserve m__Topics(i__Alloc)
            '  The array has been expanded by one slot at position i__Alloc,
            '  but we need a 0-based index, hence:
            i_FreePtr = i__Alloc

            '---  Increment the layer count
            i__Alloc += 1

        End If

        '---  Done
        Return i_FreePtr

    End Function

    Friend Function Contains(ByVal m_Topic As MM.Topic) As Boolean

        '---  Returns True if the given item is in the pile
        Return f_Contains(m_Topic) >= 0

    End Function

    Private Function f_Contains(ByVal m_Topic As MM.Topic) As Integer

        '  Returns the index in the array to the requested item,
        '  or -1 if the given item is not present

        Dim i_Ptr As Integer
        Dim i_HitPtr As Integer = -1

        '---  Locate the given item
        For i_Ptr = 0 To i__Alloc - 1
            ' Reference comparison; a Nothing argument matches the first empty slot, if there is
            ' one.
            If m__Topics(i_Ptr) Is m_Topic Then
                i_HitPtr = i_Ptr
                Exit For
            End If
        Next i_Ptr

        '---  Done
        Return i_HitPtr

    End Function

    Friend Sub Dump(ByVal s_Caption As String)
        '---  Lists the contents of the map on the debug window

        Dim i_Ptr As Integer
        Dim s_Line As String = ""

        s_Line += vbNewLine & "------------------------"
        s_Line += vbNewLine & s_Caption & " clsTopicPile{}"
        s_Line += vbNewLine & i__Alloc.ToString & " slots allocated"

        '---  List the topics
        For i_Ptr = 0 To i__Alloc - 1
            ' Empty gaps left by Remove are skipped.
            If m__Topics(i_Ptr) IsNot Nothing Then
                s_Line += vbNewLine & Commons.f_Quote(Utilities.f_CleanTopicText(m__Topics(i_Ptr).Text))
            End If
        Next i_Ptr

        '---  Done
        s_Line += vbNewLine & "------------------------"
        Utilities.p_Trace(clsTracePane.enumTraceLevel.trl_Debug, s_Line)

    End Sub

    Friend Sub Destroy()
        Me.RemoveAll()
    End Sub
#End Region

End Class

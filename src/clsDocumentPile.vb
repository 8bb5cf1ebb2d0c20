Imports MM = Mindjet.MindManager.Interop

''' <summary>
''' No-duplicate list of documents, kept in insertion order without gaps; Item is 1-based.
''' </summary>
Friend Class clsDocumentPile
#Region "DOM"
#End Region
#Region "Implementation"
    '------------------------------------------------------------------------
    '   Implementation
    '------------------------------------------------------------------------

    ''' <summary>The actual array of documents; entries are kept compacted without gaps</summary>
    Private m_Documents() As MM.Document
    ''' <summary>Total number of entries in this pile</summary>
    Private i__Count As Integer = 0

#End Region
#Region "Implementation"
    '------------------------------------------------------------------------
    '   Implementation
    '------------------------------------------------------------------------

    Friend Sub New()
        ' With i__Count still 0 the loop in Destroy does nothing, so this just leaves an empty
        ' pile with no array.
        Me.Destroy()
    End Sub

    '  Implements the no-duplicate list of MM documents, which allows
    '  easy removal and addition of items.
    Friend Sub Destroy()

        '---  Remove all documents
        Dim i_Ptr As Integer
        For i_Ptr = 0 To i__Count - 1
            If m_Documents(i_Ptr) IsNot Nothing Then
                m_Documents(i_Ptr) = Nothing
            End If
        Next i_Ptr

        '---  Remove the document array
        m_Documents = Nothing

        '---  Reset the counter
        i__Count = 0

    End Sub

    '  Implements a count device
    Friend ReadOnly Property Count() As Integer
        Get
            Return i__Count
        End Get
    End Property

    '  Implements provision of the indexed array of documents
    Friend ReadOnly Property Item(ByVal i_Index As Integer) As MM.Document
        Get

            Dim m_Document As MM.Document = Nothing

            ' Valid indexes are 1 to Count; anything else returns Nothing instead of raising.
            ' Item(1) reads m_Documents(0).
            If i_Index > 0 And i_Index <= i__Count Then
                m_Document = m_Documents(i_Index - 1)
            End If

            Return m_Document

        End Get
    End Property

    '  Implementas the Add method
    Friend Function Add(ByVal m_Item As MM.Document) As Integer

        Dim i_Count As Integer = 0

        Dim i_Ptr As Integer

        If Not f_Contains(m_Item, i_Ptr) Then

            ' Grows by one slot per new document. With i__Count = 2 the upper bound becomes 2, and
            ' the new entry goes into index 2.
            ReDim Preserve m_Documents(i__Count)
            '  The array has been expanded by one slot at position i__Count,
            '  but we need a 0-based index, hence:
            m_Documents(i__Count) = m_Item

            '---  We've added a document
            i__Count += 1

            '---  Compute the count
            i_Count += 1
        End If

        Return i_Count

    End Function

    '  Implements the Remove method
    Friend Function Remove(ByVal m_Item As MM.Document) As Integer

        Dim i_Index As Integer
        Dim i_Count As Integer = 0

        '---  Locate the given item
        Dim i_Ptr As Integer
        ' Later entries shift down one place to keep order and leave no gap. Example: with 4
        ' entries, removing index 1 moves entries 2 and 3 to 1 and 2 and clears slot 3.
        If f_Contains(m_Item, i_Ptr) Then

            '---  Eliminate that slot
            m_Documents(i_Ptr) = Nothing
            '---  Compact the array
            For i_Index = i_Ptr To i__Count - 2
                m_Documents(i_Index) = m_Documents(i_Index + 1)
            Next i_Index
            m_Documents(i__Count - 1) = Nothing

            '---  Our count has decreased
            i__Count -= 1

            '---  Stripped one element off the array
            ReDim Preserve m_Documents(i__Count)

            '---  Compute the count
            i_Count += 1
        End If

        Return i_Count

    End Function

    '  Implements a contains query
    Friend Function Contains(ByVal m_Item As MM.Document) As Boolean

        Dim i_Ptr As Integer
        Return f_Contains(m_Item, i_Ptr)

    End Function

    ''' <summary>
    ''' Matching is by reference; i_Ptr gets the index, or -1 when the document is absent.
    ''' </summary>
    Private Function f_Contains(ByVal m_Item As MM.Document, ByRef i_Ptr As Integer) As Boolean

        '  As a side effect, returns the index to the requested item,
        '  or -1 if the given item is not present

        Dim i_Index As Integer

        '---  Locate the given item
        i_Ptr = -1
        For i_Index = 0 To i__Count - 1
            If m_Documents(i_Index) Is m_Item Then
                i_Ptr = i_Index
                Exit For
            End If
        Next i_Index

        '---  Done
        f_Contains = i_Ptr >= 0

    End Function

    Friend Sub Dump(ByVal s_Caption As String)
        '---  Lists the contents of the pile on the debug window

        Dim i_Ptr As Integer
        Dim s_Line As String = ""

        s_Line += vbNewLine & "------------------------"
        s_Line += vbNewLine & s_Caption & " clsTopicPile{}" & vbNewLine
        s_Line += vbNewLine & i__Count.ToString & " items"

        '---  List the documents
        For i_Ptr = 0 To i__Count - 1
            ' Reading Name from a document that is no longer available can throw, so each entry is
            ' guarded and the dump carries on.
            Try
                s_Line += vbNewLine & Commons.f_Quote(Utilities.f_CleanTopicText(m_Documents(i_Ptr).Name))
            Catch ex As Exception
                '---  Document is out of scope
                s_Line += vbNewLine & "Document out of scope"
            End Try
        Next i_Ptr

        '---  Done
        s_Line += vbNewLine & "------------------------"
        Utilities.p_Trace(clsTracePane.enumTraceLevel.trl_Debug, s_Line)

    End Sub
#End Region

End Class

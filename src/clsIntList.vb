Option Compare Binary
Option Explicit On
Option Strict On

''' <summary>
''' List of Integers: the marker indexes of one marker group (one list of a clsIntLists), or a
''' plain list of indexes such as the group indexes of clsMapMarkerSet.FindGroups. The index of
''' Item is 0-based. A value may be held more than once, so the Averaging behaviour counts every
''' child topic.
''' </summary>
Friend Class clsIntList
  '===========================================================================
  '  Generic collection of integers
  '
  '  The list of an ordered group (OrderForwards / OrderReverse) keeps its values
  '  in precedence order, so Item(0) is the marker that wins: the lowest marker
  '  index for OrderForwards, the highest for OrderReverse. Any other list keeps
  '  the order in which the values were added.
  '===========================================================================
  '
  Private i__Values() As Integer
  Private i__Count As Integer = 0
  ''' <summary>1 keeps the values ascending, -1 descending, 0 in the order they were added</summary>
  Private i__Order As Integer = 0
  '
  ''' <summary>
  ''' o_MapMarkerSet and i_Group name the marker group whose marker indexes the list holds; the
  ''' group's behaviour decides the order. New clsIntList(Nothing, Nothing) is a list that belongs
  ''' to no group and keeps the order of Add.
  ''' </summary>
  Friend Sub New(ByVal o_MapMarkerSet As clsMapMarkerSet, ByVal i_Group As Integer)
    MyBase.New()
    ' Destroy runs here, so the array starts as Nothing. The first ReDim Preserve in Add creates
    ' it.
    Me.Destroy()
    If o_MapMarkerSet IsNot Nothing Then
      If o_MapMarkerSet(i_Group) IsNot Nothing Then
        Select Case o_MapMarkerSet(i_Group).Behaviour
          Case enumManagedBehaviour.mgb_OrderForwards
            i__Order = 1
          Case enumManagedBehaviour.mgb_OrderReverse
            i__Order = -1
        End Select
      End If
    End If
  End Sub
  Friend Sub Destroy()
    Me.Clear()
  End Sub
  Friend Sub Clear()
    i__Values = Nothing
    i__Count = 0
  End Sub
  Friend ReadOnly Property Count() As Integer
    Get
      '
      Count = i__Count
      '
    End Get
  End Property
  Friend ReadOnly Property IsEmpty() As Boolean
    Get
      '
      IsEmpty = (i__Count = 0)
      '
    End Get
  End Property
  ''' <summary>
  ''' The index is 0-based. Reading an index outside 0..Count-1 returns -9999 (no marker);
  ''' writing one does nothing. Writing does not re-sort an ordered list: the value is put at
  ''' that position, e.g. -9999 to blank out an entry.
  ''' </summary>
  Default Friend Property Item(ByVal i_Index As Integer) As Integer
    Get
      '
      Item = N_NoIndex
      '
      If i_Index >= 0 And i_Index < i__Count Then
        '
        Item = i__Values(i_Index)
        '
      End If
      '
    End Get
    Set(ByVal i_Value As Integer)
      '
      If i_Index >= 0 And i_Index < i__Count Then
        '
        i__Values(i_Index) = i_Value
        '
      End If
      '
    End Set
  End Property
  ''' <summary>
  ''' The array grows by exactly one element per value and is copied each time. A value already
  ''' present is added again.
  ''' </summary>
  Friend Sub Add(ByVal i_Value As Integer)
    '----------------------------------------------------------------------
    '  Add the value; an ordered list inserts it after the values that
    '  precede it or are equal to it.
    '----------------------------------------------------------------------
    Dim i_Pos As Integer = i__Count
    '
    ReDim Preserve i__Values(i__Count)
    If i__Order <> 0 Then
      Do While i_Pos > 0
        If Not f_Precedes(i_Value, i__Values(i_Pos - 1)) Then Exit Do
        i__Values(i_Pos) = i__Values(i_Pos - 1)
        i_Pos -= 1
      Loop
    End If
    i__Values(i_Pos) = i_Value
    i__Count += 1
    '
  End Sub
  ''' <summary>
  ''' Adds every value of o_Other in its order. With b_Unique, a value this list already holds is
  ''' not added again, so a marker found both on the topic and by the auto markers is listed once.
  ''' </summary>
  Friend Sub Import(ByVal o_Other As clsIntList, ByVal b_Unique As Boolean)
    Dim i_Index As Integer
    '
    If o_Other IsNot Nothing Then
      For i_Index = 0 To o_Other.Count - 1
        If Not b_Unique OrElse Not f_Contains(o_Other(i_Index)) Then
          Me.Add(o_Other(i_Index))
        End If
      Next
    End If
    '
  End Sub
  ''' <summary>
  ''' Removes every entry holding the value; the entries after it move up.
  ''' </summary>
  Friend Sub Remove(ByVal i_Value As Integer)
    Dim i_Index As Integer
    Dim i_Kept As Integer = 0
    '
    For i_Index = 0 To i__Count - 1
      If i__Values(i_Index) <> i_Value Then
        i__Values(i_Kept) = i__Values(i_Index)
        i_Kept += 1
      End If
    Next
    If i_Kept = 0 Then
      Me.Clear()
    ElseIf i_Kept < i__Count Then
      ReDim Preserve i__Values(i_Kept - 1)
      i__Count = i_Kept
    End If
    '
  End Sub
  Friend Function Contains(ByVal i_Value As Integer) As Boolean
    '----------------------------------------------------------------------
    '  PUBLIC version of f_Contains
    '----------------------------------------------------------------------
    '
    Contains = f_Contains(i_Value)
    '
  End Function
  Private Function f_Contains(ByVal i_Value As Integer) As Boolean
    '----------------------------------------------------------------------
    '  Return true if value is in list.
    '----------------------------------------------------------------------
    Dim b_Exists As Boolean = False
    Dim i_Index As Integer
    '
    For i_Index = 0 To i__Count - 1
      If i__Values(i_Index) = i_Value Then
        b_Exists = True
        Exit For
      End If
    Next
    '
    f_Contains = b_Exists
    '
  End Function
  Private Function f_Precedes(ByVal i_Value As Integer, ByVal i_Other As Integer) As Boolean
    '----------------------------------------------------------------------
    '  Return true if i_Value comes strictly before i_Other in this list's order
    '----------------------------------------------------------------------
    '
    If i__Order > 0 Then
      f_Precedes = (i_Value < i_Other)
    Else
      f_Precedes = (i_Value > i_Other)
    End If
    '
  End Function
End Class

Option Compare Binary
Option Explicit On
Option Strict On

''' <summary>
''' One clsIntList per marker group of a clsMapMarkerSet, indexed like the groups (0-based). The
''' number of lists is the group count when the object is made.
''' </summary>
Friend Class clsIntLists
  '===========================================================================
  '  Marker index lists, one per marker group
  '===========================================================================
  '
  Private o__Lists() As clsIntList
  Private i__Count As Integer = 0
  '
  Friend Sub New(ByVal o_MapMarkerSet As clsMapMarkerSet)
    MyBase.New()
    Dim i_Group As Integer
    '
    o__Lists = Nothing
    i__Count = o_MapMarkerSet.Count
    If i__Count > 0 Then
      ReDim o__Lists(i__Count - 1)
      For i_Group = 0 To i__Count - 1
        ' Each list takes the order of its group's behaviour.
        o__Lists(i_Group) = New clsIntList(o_MapMarkerSet, i_Group)
      Next
    End If
  End Sub
  Friend Sub Destroy()
    Dim i_Group As Integer
    '
    For i_Group = 0 To i__Count - 1
      o__Lists(i_Group).Destroy()
      o__Lists(i_Group) = Nothing
    Next
    o__Lists = Nothing
    i__Count = 0
  End Sub
  ''' <summary>
  ''' A group index outside 0..Count-1 returns Nothing.
  ''' </summary>
  Default Friend ReadOnly Property Item(ByVal i_Group As Integer) As clsIntList
    Get
      '
      Item = Nothing
      '
      If i_Group >= 0 And i_Group < i__Count Then
        '
        Item = o__Lists(i_Group)
        '
      End If
      '
    End Get
  End Property
  ''' <summary>
  ''' Adds each group's list of o_Other to this object's list of the same group (see
  ''' clsIntList.Import for b_Unique). Groups that only one side has are left alone.
  ''' </summary>
  Friend Sub Import(ByVal o_Other As clsIntLists, ByVal b_Unique As Boolean)
    Dim i_Group As Integer
    '
    If o_Other IsNot Nothing Then
      For i_Group = 0 To i__Count - 1
        o__Lists(i_Group).Import(o_Other(i_Group), b_Unique)
      Next
    End If
    '
  End Sub
End Class

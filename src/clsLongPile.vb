' Keeps a list of distinct Long values in a zero-based array. Add appends a value only after a
' linear scan finds it absent, and it grows the array by one element each time. The default
' property reads items by a 1-based index. Destroy empties the list and is also what the
' constructor runs.
Option Compare Binary
Option Explicit On
Option Strict On

Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Strings
Imports Microsoft.VisualBasic.DateAndTime
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Array

Imports Mindjet.MindManager.Interop
Imports System.Runtime.InteropServices.Marshal

Imports System.Windows.Forms

Imports Microsoft.Win32


Friend Class clsLongPile
  '===========================================================================
  '  Generic collection of longs
  '
  '  Update history:
  '      18-Jan-09 1.0.1 Initial version moved from ModuleMarkerFiles.vb
  '===========================================================================
  '
  Private j__Longs() As Long
  ''' <summary>
  ''' Number of used slots. After every Add the array length equals this count, and the array is
  ''' Nothing while the count is zero.
  ''' </summary>
  Private i__Count As Integer = 0
  '
  Friend Sub New()
    MyBase.New()
    ' Starts from a Nothing array with a zero count; the first Add's ReDim Preserve turns that
    ' into a one-element array.
    Me.Destroy()
  End Sub
  Friend Sub Destroy()
    j__Longs = Nothing
    i__Count = 0
  End Sub
  Friend ReadOnly Property Count() As Integer
    Get
      '
      Count = i__Count
      '
    End Get
  End Property
  ''' <summary>
  ''' The index is 1-based and maps to array slot i_Index - 1. Out-of-range indexes return 0, which
  ''' cannot be told apart from a stored 0: after Add(7) and Add(9), these(2) is 9 and these(3) is
  ''' 0.
  ''' </summary>
  Default Friend ReadOnly Property these(ByVal i_Index As Integer) As Long
    Get
      '
      these = 0
      '
      If i_Index > 0 And i_Index <= i__Count Then
        '
        these = j__Longs(i_Index - 1)
        '
      End If
      '
    End Get
  End Property
  ''' <summary>
  ''' Repeated values are ignored, so the list behaves as a set in insertion order. Each accepted
  ''' value costs a scan and then a one-element regrow.
  ''' </summary>
  Friend Function Add(ByVal j_Item As Long) As Integer
    '----------------------------------------------------------------------
    '  Add long if it is not already present.
    '
    '  Return value is the number of additions done, i.e. 0 if long
    '  was already present, else 1
    '----------------------------------------------------------------------
    Dim i_ItemsAdded As Integer = 0
    '
    If f_Contains(j_Item) = False Then
      '
      '------------------------------------------------
      '  Previously unknown - add it to the pile
      '------------------------------------------------
      '
      ReDim Preserve j__Longs(i__Count)
      ' ReDim Preserve just set the upper bound to the old count, so the new value goes in the
      ' last slot before the count moves up.
      j__Longs(i__Count) = j_Item
      Me.i__Count += 1
      '
      i_ItemsAdded += 1
      '
    End If
    '
    Add = i_ItemsAdded
    '
  End Function
  Friend Function Contains(ByVal j_Item As Long) As Boolean
    '----------------------------------------------------------------------
    '  PUBLIC version of f_Contains
    '----------------------------------------------------------------------
    '
    Contains = f_Contains(j_Item)
    '
  End Function
  Private Function f_Contains(ByVal j_Item As Long) As Boolean
    '----------------------------------------------------------------------
    '  Return true if item is in list.
    '----------------------------------------------------------------------
    Dim b_Exists As Boolean = False
    Dim i_Index As Integer
    '
    For i_Index = 1 To i__Count
      ' Scans only the first i__Count slots; on an empty list the loop does not run and the result
      ' is False.
      If j__Longs(i_Index - 1) = j_Item Then
        b_Exists = True
        Exit For
      End If
    Next
    '
    f_Contains = b_Exists
    '
  End Function
End Class

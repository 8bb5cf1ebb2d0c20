' Keeps a list of distinct strings in a zero-based array. Add appends a string only after a
' case-sensitive linear scan finds it absent, and it grows the array by one element each time. The
' default property reads items by a 1-based index.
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


Friend Class clsStringPile
  '===========================================================================
  '  Generic collection of strings
  '
  '  Update history:
  '      18-Jan-09 1.0.1 Initial version moved from ModuleMarkerFiles.vb
  '===========================================================================
  '
  Private s__Strings() As String = {""}
  ''' <summary>
  ''' Number of used slots. The array initializer is discarded at once, because the constructor's
  ''' Destroy call sets the array to Nothing.
  ''' </summary>
  Private i__Count As Integer = 0
  '
  Friend Sub New()
    MyBase.New()
    Me.Destroy()
  End Sub
  Friend Sub Destroy()
    s__Strings = Nothing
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
  ''' The index is 1-based. An out-of-range index returns "", which cannot be told apart from a
  ''' stored empty string.
  ''' </summary>
  Default Friend ReadOnly Property these(ByVal i_Index As Integer) As String
    Get
      Dim s_Element As String = ""
      '
      If i_Index > 0 And i_Index <= i__Count Then
        '
        s_Element = s__Strings(i_Index - 1)
        '
      End If
      '
      these = s_Element
      '
    End Get
  End Property
  ''' <summary>
  ''' Duplicates are rejected using VB string equality. "Abc" and "abc" are both kept, but after ""
  ''' has been added, Nothing is rejected, because VB's "=" treats Nothing as equal to "".
  ''' </summary>
  Friend Function Add(ByVal s_Item As String) As Integer
    '----------------------------------------------------------------------
    '  Add string if it is not already present.
    '
    '  Return value is the number of additions done, i.e. 0 if string
    '  was already present, else 1
    '----------------------------------------------------------------------
    Dim i_ItemsAdded As Integer = 0
    '
    If f_Contains(s_Item) = False Then
      '
      '------------------------------------------------
      '  Previously unknown - add it to the pile
      '------------------------------------------------
      '
      ReDim Preserve s__Strings(i__Count)
      ' ReDim Preserve just made room for exactly one more slot, at index i__Count.
      s__Strings(i__Count) = s_Item
      Me.i__Count += 1
      '
      i_ItemsAdded += 1
      '
    End If
    '
    Add = i_ItemsAdded
    '
  End Function
  Friend Function Contains(ByVal s_Item As String) As Boolean
    '----------------------------------------------------------------------
    '  PUBLIC version of f_Contains
    '----------------------------------------------------------------------
    '
    Contains = f_Contains(s_Item)
    '
  End Function
  Private Function f_Contains(ByRef s_Item As String) As Boolean
    '----------------------------------------------------------------------
    '  Return true if item is in list
    '----------------------------------------------------------------------
    Dim b_Exists As Boolean = False
    Dim i_Index As Integer
    '
    For i_Index = 1 To i__Count
      ' Option Compare Binary makes this an ordinal, case-sensitive comparison; the argument is
      ' passed ByRef but is never changed.
      If s__Strings(i_Index - 1) = s_Item Then
        b_Exists = True
        Exit For
      End If
    Next
    '
    f_Contains = b_Exists
    '
  End Function
End Class

Option Strict On
Option Explicit On

''' <summary>
''' Cache of custom icons, one item per primary signature. The array grows by one per new signature,
''' and items are never removed, so each item's index stays fixed.
''' </summary>
Friend Class clsCustomIcons

#Region "Class member variables"


  'The cache for created custom icons
  Private o__CustomIcons As clsCustomIcon()

  'The number of custom icons in the cache
  Private i__Count As Integer

#End Region 'Class member variables

#Region "Creation and destruction"


  Friend Sub New()

    'Call the constructor of my base class

    MyBase.New()

    'Initialize the class member variables to indicate an "empty" state
    'that is naturally recognised by the rest of the code

    i__Count = 0
    ' With a Nothing array and a zero count, every loop runs 0 To -1 and does nothing, so the
    ' empty cache needs no allocation.
    o__CustomIcons = Nothing
    i__Count = 0

  End Sub 'New

#End Region 'Creation and destruction

#Region "Access to cache members"


  '
  ' Returns the Custom Icon cache item identified by the specified
  ' primary signature. If not found, an icon is created using the specified
  ' topic (if any) and the item is added to the cache before it is returned.
  '
  Friend Function Item(ByVal s_PrimarySig As String, _
                       Optional ByVal m_Topic As Mindjet.MindManager.Interop.Topic = Nothing) _
               As clsCustomIcon

    Dim i_Index As Integer    'Custom Icon cache item index

    'Check if the item is already in our cache
    i_Index = f_Contains(s_PrimarySig)
    ' The item may have been found by its secondary signature. Update only works while the item
    ' has no path, so an icon whose earlier save failed is retried here.
    If i_Index >= 0 Then

      'Found it - call its Update() to ensure that everything that can 
      'be created is actually created
      '  - the icon path
      '  - the secondary signature
      o__CustomIcons(i_Index).Update(m_Topic)

    Else

      'Must add it to our cache, starting with a new cache item index and
      'redimension the cache array to make room for an extra item
      i_Index = i__Count
      ' ReDim Preserve on a Nothing array allocates a new one. With 3 items, i_Index is 3 and the
      ' array becomes 0..3, copying the existing references.
      ReDim Preserve o__CustomIcons(i_Index)

      'Update the item count
      i__Count = i__Count + 1

      'Initialize our new cache item using the specified topic (if any)
      o__CustomIcons(i_Index) = New clsCustomIcon(i_Index, s_PrimarySig, m_Topic)

    End If 'Check if the item is already in our cache

    'Return the cache item
    Return o__CustomIcons(i_Index)

  End Function 'Item()

  '
  ' Returns index of the Custom Icon cache item identified by the specified
  ' signature, if any. If not found, returns -1.
  '
  Private Function f_Contains(ByVal s_Signature As String) As Integer


    ' Matches either signature, so a caller may pass whichever one it holds.
    Dim i_Index As Integer            'Custom Icon cache item index

    'Assume not found
    f_Contains = -1

    'Loop through all my cache items
    For i_Index = 0 To i__Count - 1

      'Test if this item is the one I look for
      'Both primary and secondary sigs are checked 
      'since I don't know which one sometimes
      If o__CustomIcons(i_Index).PrimarySig = s_Signature OrElse _
         o__CustomIcons(i_Index).SecondarySig = s_Signature Then

        'Found it!
        f_Contains = i_Index
        ' The first match wins. If two items share a signature, the later one is never returned.
        Exit For

      End If 'Test if this item is the one I look for

    Next i_Index 'Loop through all my cache items

  End Function 'f_Contains()

#End Region 'Access to cache members

#Region "Diagnostics"


  '
  ' Returns a string containing my state, with a prefix in front of each line.
  ' If extended, includes complete dump of all my items.
  '
  Friend Function Dump(ByVal s_Prefix As String, _
                       ByVal b_Extended As Boolean) As String


    Dim i_Index As Integer    'Custom Icon cache item index
    Dim s_Dump As String      'Returned string

    'Insert in my report dump my state
    s_Dump = f_Format("%1%Custom Icons cache: %2% items", s_Prefix, i__Count.ToString)

    'Check if the user also needs to see what's in my items
    If b_Extended Then

      'Loop through all my cache items
      For i_Index = 0 To i__Count - 1

        'Ask the item to contribute to the report
        s_Dump = s_Dump & vbNewLine & o__CustomIcons(i_Index).Dump(s_Prefix & i_Index.ToString & ". ")

      Next i_Index 'Loop through all my cache items

    End If 'Check if the user also needs to see what's in my items

    'Return to the caller the resulting string
    Return s_Dump

  End Function 'Dump
#End Region 'Diagnostics

#Region "Destruction"


  'Destroy all the items in my cache

  Friend Sub Destroy()


    ' Local variables
    ' # # # # # # # # #

    Dim i_Index As Integer    'Custom Icon cache item index


    'Loop through all my cache items
    For i_Index = 0 To i__Count - 1

      'Destroy the cache item
      o__CustomIcons(i_Index).Destroy()
      ' Clears the slot so the item reference is released. The count is left as it is.
      o__CustomIcons(i_Index) = Nothing

    Next i_Index 'Loop through all my cache items

  End Sub 'Destroy
#End Region 'Destruction

End Class 'clsCustomIcons

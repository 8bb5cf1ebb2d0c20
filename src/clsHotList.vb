Option Strict On
Option Explicit On

''' <summary>
''' Hotlist of one map. Slots are reused, never shrunk, and each item keeps the index it was created
''' with. Removal has two steps: an item is orphaned (Removing), then a Render removes its treeview
''' node and empties it, or EndUpdate empties it without touching the treeview.
''' </summary>
Friend Class clsHotList


#Region "Class member variables"


  'My parent Map object
  Private o__Map As clsMap = Nothing

  'My work horse: I maintain a list of Hotlist items
  Private o__HotListItems() As clsHotListItem

  'The number of items in the HotList
  Private i__Count As Integer = 0

#End Region 'Class member variables

#Region "Class enums"


  '
  ' Used to track where I am as far as changing the visibility of empty nodes
  ' is concerned
  '

  Public Enum enumOptionalNodesStatus

    'Closed
    ons_Hidden

    'Just been asked to hide empty nodes, in process
    ons_Hiding

    'Just been asked to show empty nodes, in process
    ons_Showing

    'Opened
    ons_Shown

  End Enum

#End Region 'Class enums

#Region "Creation and destruction"

  '
  ' Releases my HotList items and my parent map.
  '
  Friend Sub Destroy()

    'Destroy my work horse
    p_RemoveAll()
    ' p_RemoveAll has already emptied the array. Clearing the map reference means Clear, Render
    ' and Dump must not be called after Destroy.
    o__HotListItems = Nothing
    o__Map = Nothing

  End Sub 'Destroy

  '
  ' Constructor 
  ' Argument: 
  '  o_Parent   Object that holds my parent map object
  '
  Friend Sub New(ByVal o_Parent As clsMap)

    'Chain to my parent class to take care of locale considerations
    MyBase.New()

    'Keep handy object to my parent
    o__Map = o_Parent

    'Empty the HotList
    p_RemoveAll()

  End Sub 'New
#End Region 'Creation and destruction

#Region "Update handling"

  '
  ' Starts a process that refreshes the HotList.
  ' At the end of the process, any remaining orphaned items
  ' will be removed
  '



  Friend Sub BeginUpdate(Optional ByVal m_Topic As Mindjet.MindManager.Interop.Topic = Nothing)


    'Local variables
    '# # # # # # # # #

    Dim i_Index As Integer    'Loop index to go over all the items in my HotList


    'Loop through all my HotList items and orphan the live ones
    For i_Index = 0 To i__Count - 1
      ' A live item becomes Removing here. Add reloads those still found; a Render before
      ' EndUpdate asks the map to remove the node of any other, and EndUpdate empties the rest.
      If Not o__HotListItems(i_Index).IsEmpty Then
        o__HotListItems(i_Index).Orphan()
      End If
    Next i_Index 'Loop through all my HotList items and orphan the live ones

  End Sub 'BeginUpdate

  ''' <summary>
  ''' Items still Removing are emptied directly. Their treeview nodes are not removed here, because
  ''' only Render calls RemoveTreeViewTopicNode.
  ''' </summary>
  Friend Sub EndUpdate()


    'Local variables
    '# # # # # # # # #

    Dim i_Index As Integer    'Loop index to go over all the items in my HotList


    'Loop through all my HotList items and remove orphaned ones
    For i_Index = 0 To i__Count - 1
      If o__HotListItems(i_Index).IsOrphaned Then
        o__HotListItems(i_Index).Remove()
      End If
    Next i_Index 'Loop through all my HotList items and remove orphaned ones

  End Sub 'EndUpdate

  '
  ' Adds a HotList item to my list. Empty items are reused first.
  '


  Friend Sub Add(ByVal i_GroupIndex As Integer, _
                 ByVal i_MarkerIndex As Integer, _
                 ByVal m_Topic As Mindjet.MindManager.Interop.Topic)


    'Local variables
    ' # # # # # # # # #

    Dim i_Index As Integer                            'Loop index to search list
    ' Contains includes orphaned items, so an item orphaned earlier in an update is reloaded and
    ' keeps its node instead of being duplicated. A Nothing topic matches any topic in that group
    ' and marker, so such an item is reloaded rather than added.
    Dim o_HotListItem As clsHotListItem = Nothing     'Handle to HotList item I will load


    'Check if this item already exists
    If Not Contains(o_HotListItem, True, i_GroupIndex, i_MarkerIndex, m_Topic) Then

      'No - look for an empty item first then
      'Loop among my HotList items to find an empty one that I can reuse
      For i_Index = 0 To i__Count - 1
        ' A reused slot keeps its original index, which is the key passed to the map's treeview
        ' node methods.
        If o__HotListItems(i_Index).IsEmpty Then
          o_HotListItem = o__HotListItems(i_Index)
          Exit For
        End If
      Next i_Index 'Loop among my HotList items to find an empty one that I can reuse

      'Check if I did not find a reusable item
      If o_HotListItem Is Nothing Then

        'Yes - no reusable item found -so create one
        'Start with growing my array by one item
        ReDim Preserve o__HotListItems(i__Count)

        'Create the new HotList item and keep handy reference
        o__HotListItems(i__Count) = New clsHotListItem(i__Count)
        ' A new item's index equals its array position, because items are only appended.
        o_HotListItem = o__HotListItems(i__Count)

        'Increment the array size for the next time
        i__Count = i__Count + 1

      End If 'Check if I did not find a reusable item

    End If 'Check if this item already exists

    'Load the HotList item
    o_HotListItem.Load(i_GroupIndex, i_MarkerIndex, m_Topic)

    'Discard storage of HotList item object
    o_HotListItem = Nothing

  End Sub 'Add

  ''' <summary>
  ''' Uses the -9999 and Nothing wildcards to orphan every item. The items stay Removing until the
  ''' next Render or EndUpdate. The empty-node state is set to Hidden directly, skipping the Hiding
  ''' step, because the treeview is cleared right away.
  ''' </summary>
  Friend Sub Clear()


    'Orphan all the nodes
    Orphan(N_NoIndex, N_NoIndex, Nothing)

    'Reset the empty nodes state and clear the treeview
    e__ShowEmptyNodes = enumOptionalNodesStatus.ons_Hidden
    ' The clear is wrapped in the same update bracket Render uses, so the treeview repaints once.
    o__Map.BeginTreeViewUpdate()
    o__Map.ClearTreeView()
    o__Map.EndTreeViewUpdate()

  End Sub 'Clear

  ' Orphans all HotList items found in my HotList. Usage:
  '  o       o__HotList.Orphan()                     -> orphans all my entries
  '  o       o__HotList.Orphan(iGroup, iMarker)      -> orphans all entries of the
  '                                                      specified group and marker
  '  o       o__HotList.Orphan(iGroup, iMarker, oTopic) -> orphans all entries of the
  '                                                       specified group and
  '                                                       marker referring to the
  '                                                       specified topic

  Friend Sub Orphan(Optional ByVal i_GroupIndex As Integer = N_NoIndex, _
                    Optional ByVal i_MarkerIndex As Integer = N_NoIndex, _
                    Optional ByVal m_Topic As Mindjet.MindManager.Interop.Topic = Nothing)


    'Local variables
    ' # # # # # # # # #

    Dim o_HotListItem As clsHotListItem = Nothing   'Reference to HotList item 


    'Loop until I found all items matching my search argument
    While Contains(o_HotListItem, False, i_GroupIndex, i_MarkerIndex, m_Topic)

      'Just tell this item to be orphaned
      o_HotListItem.Orphan()

    End While 'Loop until I found all items matching my search argument

    'Discard references to my objects
    o_HotListItem = Nothing

  End Sub 'Orphan
#End Region 'Update handling

#Region "Access to class members"

  '
  ' Returns a reference to the HotList item specified by its index
  '

  Default Friend ReadOnly Property Item(ByVal i_Index As Integer) As clsHotListItem

    Get

      'I assume not found
      Item = Nothing

      'Test if the user wants a valid item
      If i_Index >= 0 And i_Index < i__Count Then

        'Fine - plain access to the indexed item
        Item = o__HotListItems(i_Index)

      End If 'Test if the user wants a valid item

    End Get

  End Property 'Item(Index)

  '
  ' Returns True if the HotList contains an item for the specified combination
  ' of group, marker and topic. Return a reference to the matching HotList
  ' item.
  '

  Friend Function Contains(ByRef o_HotListItem As clsHotListItem, _
                           ByVal b_IncludeOrphaned As Boolean, _
                           Optional ByVal i_GroupIndex As Integer = N_NoIndex, _
                           Optional ByVal i_MarkerIndex As Integer = N_NoIndex, _
                           Optional ByVal m_Topic As Mindjet.MindManager.Interop.Topic = Nothing) _
                        As Boolean


    'Local variables
    ' # # # # # # # # #

    Dim i_Index As Integer    'Index to loop through all my HotList items


    ' -9999 and Nothing act as wildcards, so -9999 can never be a real group or marker index.
    ' Empty items never match. Orphan relies on orphaned items being excluded, so that each pass
    ' of its loop finds a new item and the loop ends.
    Contains = False

    'Return a null item reference
    o_HotListItem = Nothing

    'Loop through all my HotList items
    For i_Index = 0 To i__Count - 1

      'Check if this item is not empty and possibly exclude
      'orphaned items
      If Not o__HotListItems(i_Index).IsEmpty AndAlso _
             (b_IncludeOrphaned Or Not o__HotListItems(i_Index).IsOrphaned) Then

        'See if this item matches the specified item description
        If o__HotListItems(i_Index).Contains(i_GroupIndex, i_MarkerIndex, m_Topic) Then

          'Found it - return a handle to it
          o_HotListItem = o__HotListItems(i_Index)
          ' Only the first match is returned.
          Contains = True
          Exit For

        End If 'Check if it matches

      End If 'Check if this item is not empty

    Next i_Index 'Loop through all my HotList items

  End Function 'Contains
  '
  ' Deletes all items in my list
  '

  Friend Sub RemoveAll()

    Call p_RemoveAll()

  End Sub 'RemoveAll

  '
  ' Deletes all items in my list - non API version
  '

  Private Sub p_RemoveAll()


    'Local variables
    ' # # # # # # # # #

    Dim i_Index As Integer  'Index used to loop through all map items

    'Loop through all my map items
    For i_Index = 0 To i__Count - 1
      ' Remove only resets the item's status. Its treeview node is left alone.
      o__HotListItems(i_Index).Remove()
    Next i_Index 'Loop through all our map items

    'Empty my item list and reset my counter
    o__HotListItems = Nothing
    ' A zero count makes every loop a no-op, and the next Add allocates a fresh array.
    i__Count = 0

  End Sub 'p_RemoveAll

  '
  ' Used to track where I am as far as changing the visibility of empty nodes
  ' is concerned
  '
  Private e__ShowEmptyNodes As enumOptionalNodesStatus = enumOptionalNodesStatus.ons_Hidden

  '
  ' True if empty nodes are visible
  '
  Friend Property ShowEmptyNodes() As Boolean

    Get

      'True if I am showing or have shown empty nodes
      Return (e__ShowEmptyNodes = enumOptionalNodesStatus.ons_Showing Or _
              e__ShowEmptyNodes = enumOptionalNodesStatus.ons_Shown)

    End Get

    Set(ByVal b_Value As Boolean)


      'Tests where I am in the process of showing/hiding empty nodes
      Select Case e__ShowEmptyNodes

        ' A request that matches the current direction (Hidden with False, Shown with True)
        ' changes nothing.
        Case enumOptionalNodesStatus.ons_Hidden
          ' # # # # # # # # # # # # # # # #
          'Hidden 

          If b_Value Then
            Me.e__ShowEmptyNodes = enumOptionalNodesStatus.ons_Showing
          End If

        ' Hiding is only reached from Shown, and Render has not yet hidden the nodes, so they are
        ' still visible. The state goes straight to Shown without a new ShowEmptyNodes call.
        Case enumOptionalNodesStatus.ons_Hiding
          ' # # # # # # # # # # # # # # # #
          'I am hiding empty topics, but now asked to show empty topics

          If b_Value Then
            Me.e__ShowEmptyNodes = enumOptionalNodesStatus.ons_Shown
          End If

        ' The show has not been rendered yet, so cancelling it needs no treeview work.
        Case enumOptionalNodesStatus.ons_Showing
          ' # # # # # # # # # # # # # # # #
          'I am showing empty topics but now asked to hide empty topics

          If Not b_Value Then
            Me.e__ShowEmptyNodes = enumOptionalNodesStatus.ons_Hidden
          End If

        Case enumOptionalNodesStatus.ons_Shown
          ' # # # # # # # # # # # # # # # #
          'Showing empty topics. A request to hide empty topics
          'triggers a state of transition that will complete at the 
          'next rendering
          If Not b_Value Then
            Me.e__ShowEmptyNodes = enumOptionalNodesStatus.ons_Hiding
          End If

      End Select 'Tests where I am in the process of showing/hiding empty nodes

    End Set

  End Property 'ShowEmptyNodes
#End Region 'Access to class members

#Region "Rendering"


  '
  ' Process all my Hotlist items so that the treeview gets updated to
  ' reflect the new contents of the hotlist
  '
  Friend Sub Render()


    ' Local variables
    ' # # # # # # # # #

    Dim i_Index As Integer   'Loop index to cycle through all my hotlist items


    'Begin a treeview update that will disable its refresh
    'Many items are being added or removed, this will make
    'the treeview paint much more efficiently
    o__Map.BeginTreeViewUpdate()

    'Show empty treeview nodes if requested by user
    If Me.e__ShowEmptyNodes = enumOptionalNodesStatus.ons_Showing Then
      ' Empty nodes are shown before the items render, so nodes added in this pass appear under
      ' visible groups.
      Me.o__Map.ShowEmptyNodes()
      Me.e__ShowEmptyNodes = enumOptionalNodesStatus.ons_Shown
    End If

    'Loop through all my hotlist items
    For i_Index = 0 To i__Count - 1

      'Get the hotlist item to render itself
      o__HotListItems(i_Index).Render(Me.o__Map)

    Next i_Index

    'Hide empty treeview nodes if requested by user
    If Me.e__ShowEmptyNodes = enumOptionalNodesStatus.ons_Hiding Then
      ' Hiding runs after the items render, so it acts on the tree as this pass left it.
      Me.o__Map.HideEmptyNodes()
      Me.e__ShowEmptyNodes = enumOptionalNodesStatus.ons_Hidden
    End If

    'Done treeview update, allow the treeview to be repainted
    Me.o__Map.EndTreeViewUpdate()


  End Sub 'Render
#End Region 'Rendering

#Region "Diagnostics"

  '
  ' Returns a string containing my state
  '
  ' Arguments
  ' s_Caption     Caption of the function to dump my state
  ' b_Extended    True if an extended dump is to be produced
  '
  Friend Function Dump(ByVal s_Caption As String, _
                       ByVal b_Extended As Boolean) As String


    'Local variables
    ' # # # # # # # # #

    Dim i_Index As Integer  'Item index to loop through all the HotList items
    Dim s_Dump As String    'String used to build the dump


    'Get my basic state in the dump
    s_Dump = ""
    ' Reads o__Map.Document, so it needs a live parent map.
    s_Dump = s_Dump & f_Format("HotList for map <%1%> " & _
                               "%2%  " & _
                               "%3% entries", _
                               o__Map.Document.Name, s_Caption, i__Count.ToString)

    'If user wants a detailed dump, get it now by asking
    'all my items

    'Loop through all the HotList items
    If b_Extended Then
      For i_Index = 0 To i__Count - 1
        ' Each item is dumped on its own line, prefixed by a space.
        s_Dump = s_Dump & f_Format("%n%%1%", _
                                   o__HotListItems(i_Index).Dump(" ", b_Extended))
      Next i_Index 'Loop through all the HotList items
    End If ' If b_Extended 

    'We are done - return the result to the caller
    Return (s_Dump)

  End Function 'Dump

#End Region 'Diagnostics

End Class 'clsHotList

''' <summary>
''' One hotlist entry. Its lifecycle is Removed, then Rendering after Load, then Rendered after a
''' successful Render. Orphan moves it to Removing, and Render or Remove returns it to Removed.
''' </summary>
Friend Class clsHotListItem


#Region "Class member variables"


  'Index in my parent's list
  Private i__Index As Integer

  'This item's status
  Private e__Status As enumHotListItemStatus = enumHotListItemStatus.hli_Removed

  '
  ' Group-related data:
  ' i_GroupIndex    Index of group in markers.ini
  '
  Private i__GroupIndex As Integer = N_NoIndex

  '
  ' Marker-related data:
  ' i_MarkerIndex   Index of marker in markers.ini
  '
  Private i__MarkerIndex As Integer = N_NoIndex

  '
  ' Topic-related data:
  ' m_Topic    Handle to the topic, if one exists
  '
  Private m__Topic As Mindjet.MindManager.Interop.Topic = Nothing


  '
  ' Text - used for display, obtained from topic
  '
  Private s__Text As String = ""
#End Region 'Class member variables

#Region "Class enums"


  '
  ' Possible HotList item status:
  '

  Friend Enum enumHotListItemStatus

    ''' <summary>
    ''' This first member has the enum's default value (0), so the explicit Removed initializers are
    ''' what make a new item empty.
    ''' </summary>
    hli_Removing  'Item being removed, treeview processing pending
    hli_Removed    'Item is removed (empty)
    hli_Rendering
    hli_Rendered

  End Enum 'enumHotListItemStatus

#End Region 'Class enums

#Region "Creation and destruction"


  '
  ' Represents a HotList item.
  ' Each Hotlist item is tied to a specific marker in a specific group 
  ' and is displayed under the treeview node that represents
  ' the marker/group. A hotlist item is normally attached to a topic,
  ' and when present, the text of this topic is kept with it. 
  '


  Friend Sub Destroy()

    'Break reference to topic
    p_Remove()

  End Sub 'Destroy

  '
  ' Class constructor
  '

  Friend Sub New(ByVal i_Index As Integer)

    'Chain to my parent class to 
    'handle locale variances
    MyBase.New()

    'Keep my index handy
    i__Index = i_Index

    'Set my status to empty
    e__Status = enumHotListItemStatus.hli_Removed

  End Sub 'New
#End Region 'Creation and destruction

#Region "Access to class members"


  '
  ' I maintain the status of the HotList items
  '

  Friend Property Status() As enumHotListItemStatus

    Get

      Return Me.e__Status

    End Get

    Set(ByVal e_Value As enumHotListItemStatus)

      ' Writes any status directly, bypassing Load, Orphan and Remove.
      Me.e__Status = e_Value

    End Set

  End Property 'Status

  '
  ' Returns True if the item is empty
  '

  Friend ReadOnly Property IsEmpty() As Boolean

    Get

      IsEmpty = (Me.e__Status = enumHotListItemStatus.hli_Removed)

    End Get

  End Property 'IsEmpty

  '
  ' Returns True if the item is in the process of being removed
  '

  Friend ReadOnly Property IsOrphaned() As Boolean

    Get

      IsOrphaned = (Me.e__Status = enumHotListItemStatus.hli_Removing)

    End Get

  End Property 'IsOrphaned

  ''' <summary>
  ''' Group, marker and topic are overwritten. With no topic, s__Text keeps whatever it held before.
  ''' </summary>
  Friend Sub Load(ByVal i_GroupIndex As Integer, _
                  ByVal i_MarkerIndex As Integer, _
                  ByVal m_Topic As Mindjet.MindManager.Interop.Topic)

    'Save group and marker index
    Me.i__MarkerIndex = i_MarkerIndex
    Me.i__GroupIndex = i_GroupIndex

    'Add topic, if one is provided, and load text
    Me.m__Topic = m_Topic
    If Not Me.m__Topic Is Nothing Then
      Try
        ' A failure here falls back to empty text, so Load always reaches the Rendering status.
        Me.s__Text = Utilities.f_CleanTopicText(Me.m__Topic.Text)
      Catch ex As Exception
        'Fall back to empty string
        Me.s__Text = ""
      End Try
    End If ' If Not Me.m__Topic Is Nothing  

    'Add flag to render the item
    Me.e__Status = enumHotListItemStatus.hli_Rendering

  End Sub 'Load

  ''' <summary>
  ''' -9999 matches any group or marker, and a Nothing topic matches any topic. A given topic is
  ''' compared by reference with Is.
  ''' </summary>
  Friend Function Contains(Optional ByVal i_GroupIndex As Integer = N_NoIndex, _
                           Optional ByVal i_MarkerIndex As Integer = N_NoIndex, _
                           Optional ByVal m_Topic As Mindjet.MindManager.Interop.Topic = Nothing) _
               As Boolean

    'Assume no match
    Contains = False

    'Check if the currently loaded info is compatible with specified data
    If (i_GroupIndex = N_NoIndex Or i_GroupIndex = Me.i__GroupIndex) AndAlso _
       (i_MarkerIndex = N_NoIndex Or i_MarkerIndex = Me.i__MarkerIndex) Then

      Contains = ((m_Topic Is Nothing) Or (m_Topic Is Me.m__Topic))

    End If 'Check if the currently loaded info is compatible

  End Function 'Contains

  Friend ReadOnly Property Text() As String

    Get

      'Return the text that was retrieved from the topic
      'Already "cleaned"
      Return (Me.s__Text)

    End Get

  End Property 'Text

  Friend ReadOnly Property Topic() As Mindjet.MindManager.Interop.Topic

    Get

      Topic = Me.m__Topic

    End Get

  End Property 'Topic

  ''' <summary>
  ''' Only marks the item. The treeview node is removed at the next Render.
  ''' </summary>
  Friend Sub Orphan()

    'Update status to removing
    Me.e__Status = enumHotListItemStatus.hli_Removing

  End Sub 'Orphan
#End Region 'Access to class

#Region "Update handling"


  Friend Sub Remove()

    Call p_Remove()

  End Sub 'Remove

  ''' <summary>
  ''' Group, marker and text are kept. Only the topic and status are cleared.
  ''' </summary>
  Private Sub p_Remove()

    'No need to do cleanup first
    'Simply empty item
    Me.m__Topic = Nothing
    Me.e__Status = enumHotListItemStatus.hli_Removed

  End Sub 'p_Remove
#End Region 'Update handling

#Region "Rendering"


  '
  ' Render the item in the Hotlist treeview
  ' Arguments:
  '  o_Map     Parent map object

  Friend Sub Render(ByVal o_Map As clsMap)


    ' Rendered and Removed items need no treeview work.
    Select Case Me.e__Status

      ' The node is located by group, marker and this item's fixed index.
      Case enumHotListItemStatus.hli_Removing
        ' # # # # # # # # # # # # # # #
        'Remove node from HotList treeview

        'Ask the treeview to remove the node from the treeview
        o_Map.RemoveTreeViewTopicNode(i__GroupIndex, i__MarkerIndex, i__Index)

        'Mark the item as removed
        p_Remove()


      ' If the map refuses the node, the status stays Rendering and the next Render tries again.
      Case enumHotListItemStatus.hli_Rendering
        ' # # # # # # # # # # # # # # #
        'Add node to Hotlist treeview

        'Locals
        ' # # # # # # # # #
        Dim o_DummyTreeNode As System.Windows.Forms.TreeNode = Nothing  'Use dummy handle to return parameters
        '  from RTV methods

        'Ask the map to add a hotlist item
        If o_Map.AddTreeViewTopicNode(o_DummyTreeNode, i__GroupIndex, i__MarkerIndex, i__Index) Then

          'Marked item as rendered
          'The returned tree node is not needed here
          Me.e__Status = enumHotListItemStatus.hli_Rendered

        End If

        'Discard all references
        o_DummyTreeNode = Nothing

    End Select

  End Sub 'Render
#End Region 'Rendering

#Region "Diagnostics"

  '
  ' Returns a string with the dump of the contents and state of my object.
  ' 

  Friend Function Dump(ByVal s_Prefix As String, ByVal b_Extended As Boolean) As String


    ' Local variables
    ' # # # # # # # # #

    Dim s_Dump As String = ""  'Returned string

    'Assemble the text
    Return (f_Format("%1%HotList index %2%: " & _
                     "Status=%3%, " & _
                     "GroupIndex=%4%, " & _
                     "MarkerIndex=%5%, " & _
                     "Text=<%6%>, " & _
                     "Topic=%7%", _
                     s_Prefix, _
                     Me.i__Index.ToString, _
                     e__Status.ToString, _
                     Me.i__GroupIndex.ToString, _
                     Me.i__MarkerIndex.ToString, _
                     Me.s__Text, _
                     CStr(IIf(Not Me.m__Topic Is Nothing, "Defined", "Undefined"))))

  End Function 'Dump
#End Region 'Diagnostics

End Class 'clsHotListItem

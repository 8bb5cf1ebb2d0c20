Imports Microsoft.Win32
Imports Mindjet.MindManager.Interop

''' <summary>J29-J33: the hot-list pane (frmHotList in the add-in's task pane).</summary>
Public Class HotListTests

    ''' <summary>
    ''' Top-level nodes are checked in exact order. Selecting a topic node below a marker node must
    ''' leave that topic, and nothing else, as the host's selection.
    ''' </summary>
    <Fact>
    Public Sub TopicNodeClick_SelectsThatTopicInTheHost()
        Using o_Host As New HostSession()
            ' f_ActivePane enables the map and waits until the tree has nodes, so the nodes below
            ' are in place when they are read.
            Dim o_Tree As TreeView = HotListModule.f_Tree(HotListModule.f_ActivePane(o_Host))
            Assert.Equal({"Priority", "Progress", "Tags", "Flags", "Categories", "Mood", "Resources", "Font Colors"}, o_Tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
            ' The marker node's children are its topics in the order shown, so this passes only
            ' with API before Database.
            Assert.Equal({"API", "Database"}, HotListModule.f_Node(o_Tree, "Priority", "Priority 3").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())

            ' Setting SelectedNode stands in for a click. The path runs group, marker, topic, and
            ' f_Node throws unless each text matches exactly one node at its level.
            o_Tree.SelectedNode = HotListModule.f_Node(o_Tree, "Priority", "Priority 3", "Database")
            ' The host's Selection is read from index 1 to Count, so for one selected topic this
            ' yields a one-element array.
            Assert.Equal({"Database"}, Enumerable.Range(1, o_Host.Doc.Selection.Count).Select(Function(i) CType(o_Host.Doc.Selection(i), Topic).Text).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub EditFromTree_MarkerNodeClickSetsThenClearsItOnTheSelectedTopics()
        Using o_Host As New HostSession()
            Dim o_Form As PowerMarkersMM9.frmHotList = HotListModule.f_ActivePane(o_Host)
            o_Form.chkTreeViewEditing.Checked = True
            ' Both topics are selected before the marker node is clicked, so the edit applies to
            ' each of them.
            o_Host.Doc.Selection.Set({o_Host.Topic("API"), o_Host.Topic("Dark mode")})

            ' Editing shows the empty marker nodes too, such as the unused tag "Blocked".
            HotListModule.f_Tree(o_Form).SelectedNode = HotListModule.f_Node(HotListModule.f_Tree(o_Form), "Tags", "Blocked")
            ' The first selection of the "Blocked" node adds the tag to every selected topic.
            Assert.True(o_Host.Topic("API").TextLabels.ContainsTextLabel("Blocked"))
            Assert.True(o_Host.Topic("Dark mode").TextLabels.ContainsTextLabel("Blocked"))

            ' Selecting the same node a second time removes the tag from both topics again.
            HotListModule.f_Tree(o_Form).SelectedNode = HotListModule.f_Node(HotListModule.f_Tree(o_Form), "Tags", "Blocked")
            Assert.False(o_Host.Topic("API").TextLabels.ContainsTextLabel("Blocked"))
            Assert.False(o_Host.Topic("Dark mode").TextLabels.ContainsTextLabel("Blocked"))
        End Using
    End Sub

    ''' <summary>An update cycle keeps the items found again and empties those no longer found.</summary>
    <Fact>
    Public Sub UpdateCycle_RemovesItemsNotFoundAgain()
        Using o_Host As New HostSession()
            ' Called only for its side effect: the map is enabled and the pane is filled, so
            ' ActiveMap.HotList holds items before it is read.
            HotListModule.f_ActivePane(o_Host)
            Dim o_HotList As PowerMarkersMM9.clsHotList = PowerMarkersMM9.Utilities.o_Maps.ActiveMap.HotList
            ' o_Item is passed by position to each Contains call and is not read afterwards here.
            Dim o_Item As PowerMarkersMM9.clsHotListItem = Nothing
            ' Group 0 is "Priority +", marker 2 "Priority 3": API and Database.
            Assert.True(o_HotList.Contains(o_Item, False, 0, 2, o_Host.Topic("API")))

            ' Inside this cycle only Database is added again for group 0, marker 2, and API is
            ' not.
            o_HotList.BeginUpdate()
            o_HotList.Add(0, 2, o_Host.Topic("Database"))
            o_HotList.EndUpdate()

            ' After EndUpdate the item added in the cycle is still listed.
            Assert.True(o_HotList.Contains(o_Item, True, 0, 2, o_Host.Topic("Database")))
            ' API, which was not added again, is no longer listed for that marker.
            Assert.False(o_HotList.Contains(o_Item, True, 0, 2, o_Host.Topic("API")))
        End Using
    End Sub

    ''' <summary>
    ''' A roll-up over a topic that holds two tags by hand, one of them also rolled up from a child:
    ''' the other one stays listed as set by hand.
    ''' </summary>
    <Fact>
    Public Sub Enable_OverHandSetTags_KeepsTheOtherHandSetTagListed()
        ' Stored before the host session starts and removed in the Finally, so this option cannot
        ' leak into other tests.
        HostSession.SetOption("WarnBeforeOverwrite", 0)
        Try
            Using o_Host As New HostSession()
                ' Both tags are set on Design by hand before the pane is opened and the map is
                ' enabled.
                o_Host.Topic("Design").TextLabels.AddTextLabel("Review", False)
                o_Host.Topic("Design").TextLabels.AddTextLabel("Blocked", False)
                Dim o_Form As PowerMarkersMM9.frmHotList = HotListModule.f_ActivePane(o_Host)
                o_Host.Command("Active").Execute()

                ' Contains rather than Equal, so other topics may also be listed under "Blocked".
                Assert.Contains("Design", HotListModule.f_Node(HotListModule.f_Tree(o_Form), "Tags", "Blocked").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            End Using
        Finally
            HostSession.DeleteOption("WarnBeforeOverwrite")
        End Try
    End Sub

    <Fact>
    Public Sub HideCompletedTasks_TakesTheMarkersOfFinishedTasksOffTheList()
        Using o_Host As New HostSession()
            Dim o_Form As PowerMarkersMM9.frmHotList = HotListModule.f_ActivePane(o_Host)
            ' The baseline: with the option off, Requirements is listed under Priority 1.
            Assert.Contains("Requirements", HotListModule.f_Node(HotListModule.f_Tree(o_Form), "Priority", "Priority 1").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))

            o_Form.chkHideCompletedTasks.Checked = True
            ' Ticking the box rebuilds the list with no idle call, and only Release is left under
            ' Priority 1.
            Assert.Equal({"Release"}, HotListModule.f_Node(HotListModule.f_Tree(o_Form), "Priority", "Priority 1").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub CopyLink_PutsTheIndentedListOnTheClipboard()
        Using o_Host As New HostSession()
            Dim o_Form As PowerMarkersMM9.frmHotList = HotListModule.f_ActivePane(o_Host)
            ' Every modal window that opens during the copy is answered OK.
            Using o_Answerer As New ModalAnswerer(Function(o_Box) DialogResult.OK)
                HotListModule.p_ClickLink(o_Form.lnkCopyTree)
                ' The copy opens exactly one modal window.
                Assert.Single(o_Answerer.Seen)
            End Using
            ' Lines are joined with CRLF and indented two spaces per level. StartsWith leaves the
            ' lines after "Priority 2" unchecked.
            Assert.StartsWith(String.Join(vbCrLf, "Priority", "  Priority 1", "    Release", "    Requirements", "  Priority 2"), Clipboard.GetText())
        End Using
    End Sub

    <Fact>
    Public Sub ShowButtonsLink_TogglesTheOptionAndTheLayout()
        Using o_Host As New HostSession()
            Dim o_Form As PowerMarkersMM9.frmHotList = HotListModule.f_ActivePane(o_Host)
            ' The stored option before the click, so the test works whichever way it was set.
            Dim b_Shown As Boolean = HotListModule.f_ShowButtons()
            Dim i_LineTop As Integer = o_Form.lblLine.Top

            HotListModule.p_ClickLink(o_Form.linkShowHotListButtons)
            Assert.Equal(Not b_Shown, HotListModule.f_ShowButtons())
            Assert.Equal(If(b_Shown, "Show buttons", "Hide buttons"), o_Form.linkShowHotListButtons.Text)
            ' When the buttons were shown, hiding them moves lblLine up. When they were hidden,
            ' showing them must not leave the line higher.
            Assert.Equal(b_Shown, o_Form.lblLine.Top < i_LineTop)

            ' A second click restores both the option and the exact line position.
            HotListModule.p_ClickLink(o_Form.linkShowHotListButtons)
            Assert.Equal(b_Shown, HotListModule.f_ShowButtons())
            Assert.Equal(i_LineTop, o_Form.lblLine.Top)
        End Using
    End Sub

End Class

Friend Module HotListModule

    ''' <summary>Enables the map and idles until the pane's form has drawn its tree; returns the form.</summary>
    Friend Function f_ActivePane(ByVal o_Host As HostSession) As PowerMarkersMM9.frmHotList
        ' Executing Active toggles the map's active mode. Here it is meant to turn the mode on for
        ' a fresh session.
        o_Host.Command("Active").Execute()
        ' The first task pane's window handle is mapped back to its Windows Forms control. The
        ' cast fails if that pane does not hold a frmHotList.
        Dim o_Form As PowerMarkersMM9.frmHotList = CType(System.Windows.Forms.Control.FromHandle(New IntPtr(o_Host.App.TaskPanes(1).hWnd)), PowerMarkersMM9.frmHotList)
        ' The host shows the window of the pane on show (the stand-in does so only in its example window).
        o_Form.Show()
        ' Idles until some TreeView on the form has at least one node, so callers never see an
        ' empty tree.
        RollupModule.p_IdleUntil(o_Host, Function() o_Form.Controls.OfType(Of TreeView).Any(Function(t) t.Nodes.Count > 0))
        Return o_Form
    End Function

    Friend Function f_Tree(ByVal o_Form As PowerMarkersMM9.frmHotList) As TreeView
        ' Single throws if the form holds no TreeView or more than one.
        Return o_Form.Controls.OfType(Of TreeView).Single()
    End Function

    ''' <summary>The node reached by the texts given, from the top level down.</summary>
    Friend Function f_Node(ByVal o_Tree As TreeView, ByVal ParamArray as_Texts() As String) As TreeNode
        ' The walk starts at the top-level nodes and steps into the children of each match. With
        ' no texts it returns Nothing.
        Dim o_Nodes As TreeNodeCollection = o_Tree.Nodes
        Dim o_Node As TreeNode = Nothing
        For Each s_Text As String In as_Texts
            o_Node = o_Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = s_Text)
            o_Nodes = o_Node.Nodes
        Next
        Return o_Node
    End Function

    ''' <summary>A click on a link label (LinkClicked on its first link).</summary>
    Friend Sub p_ClickLink(ByVal o_Link As LinkLabel)
        ' LinkLabel has no public click method, so the protected OnLinkClicked is invoked by
        ' reflection with the first link. This raises LinkClicked as a real click would.
        GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(o_Link, {New LinkLabelLinkClickedEventArgs(o_Link.Links(0))})
    End Sub

    Friend Function f_ShowButtons() As Boolean
        Using o_Key As RegistryKey = Registry.CurrentUser.OpenSubKey(HostSession.T_OptionsKey)
            ' A missing value reads as 1, so the buttons count as shown by default. Any nonzero
            ' value also counts as shown.
            Return CInt(o_Key.GetValue("ShowHotListButtons", 1)) <> 0
        End Using
    End Function

End Module

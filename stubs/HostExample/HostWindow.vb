' The stand-in host's window (stand-in for the host application, not the real host). It shows the
' active map's topics with their markers, a strip with the add-in's ribbon buttons, the task panes
' and the topic popup menu, and offers the few edits that let a user try the add-in. Everything is
' read from the stand-in's object model when the window is idle.
Imports MM = Mindjet.MindManager.Interop

Public Class HostWindow
    Inherits Form

    Private ReadOnly m__App As MM.Application
    Private ReadOnly o__Strip As New ToolStrip()
    Private ReadOnly o__Tree As New TreeView() With {.Dock = DockStyle.Fill, .HideSelection = False}
    Private ReadOnly o__Panes As New TabControl() With {.Dock = DockStyle.Fill}
    Private ReadOnly o__Split As New SplitContainer() With {.Dock = DockStyle.Fill}
    Private ReadOnly o__Popup As New ContextMenuStrip()
    Private ReadOnly o__Timer As New Timer() With {.Interval = 200}
    Private ReadOnly o__Clock As Stopwatch = Stopwatch.StartNew()
    ''' <summary>The add-in's windows by the handles it gave (Mono makes a new handle when a form is docked).</summary>
    Private ReadOnly o__Windows As New Dictionary(Of Integer, Control)()
    Private o__Buttons As New List(Of MM.Control)()
    Private o__Topics As New List(Of MM.Topic)()
    Private o__Parents As New List(Of Integer)()
    Private o__Nodes As New List(Of TreeNode)()
    Private m__ShownDoc As MM.Document
    Private b__Busy As Boolean
    Private b__Syncing As Boolean

    Public Sub New(m_App As MM.Application)
        m__App = m_App
        Text = "Stand-in host"
        Size = New Size(1100, 700)
        Dim o_Menu As New MenuStrip()
        Dim o_File = f_Menu(o_Menu, "&File")
        f_Item(o_File, "&Open...", AddressOf p_Open, Keys.Control Or Keys.O)
        f_Item(o_File, "&Save", Sub() p_Save(False), Keys.Control Or Keys.S)
        f_Item(o_File, "Save &As...", Sub() p_Save(True))
        f_Item(o_File, "&Close", AddressOf p_CloseMap)
        f_Item(o_File, "E&xit", AddressOf Close)
        Dim o_Edit = f_Menu(o_Menu, "&Edit")
        f_Item(o_Edit, "&Undo", Sub() f_Doc()?.Undo(), Keys.Control Or Keys.Z)
        f_Item(o_Edit, "Add &subtopic...", AddressOf p_AddSubTopic, Keys.Insert)
        f_Item(o_Edit, "&Rename...", AddressOf p_Rename, Keys.F2)
        f_Item(o_Edit, "&Delete", AddressOf p_Delete, Keys.Control Or Keys.Delete)
        Dim o_Markers = f_Item(o_Edit, "&Marker", Nothing)
        AddHandler o_Markers.DropDownOpening, Sub() p_ListMarkers(o_Markers)
        o_Markers.DropDownItems.Add("-")
        f_Item(o_Edit, "Task &dates...", AddressOf p_Dates)
        f_Item(f_Menu(o_Menu, "&Tools"), "&Options...", AddressOf p_Options)
        Dim o_Window = f_Menu(o_Menu, "&Window")
        AddHandler o_Window.DropDownOpening, Sub() p_ListMaps(o_Window)
        o_Window.DropDownItems.Add("-")

        o__Split.Panel1.Controls.Add(o__Tree)
        o__Split.Panel2.Controls.Add(o__Panes)
        Controls.Add(o__Split)
        Controls.Add(o__Strip)
        Controls.Add(o_Menu)
        MainMenuStrip = o_Menu
        o__Tree.ContextMenuStrip = o__Popup

        AddHandler o__Tree.AfterSelect, AddressOf p_TreeSelected
        AddHandler o__Tree.NodeMouseClick, Sub(s, e) If e.Button = MouseButtons.Right Then o__Tree.SelectedNode = e.Node
        AddHandler o__Popup.Opening, AddressOf p_PopupOpening
        AddHandler o__Panes.SelectedIndexChanged, Sub() CType(o__Panes.SelectedTab?.Tag, MM.TaskPane)?.Activate()
        AddHandler Load, Sub() o__Split.SplitterDistance = ClientSize.Width - 380
        ' The timer only keeps messages coming, so that the window keeps becoming idle.
        o__Timer.Start()
        AddHandler System.Windows.Forms.Application.Idle, AddressOf p_OnIdle
        AddHandler FormClosed, Sub() RemoveHandler System.Windows.Forms.Application.Idle, AddressOf p_OnIdle
    End Sub

#Region "Idle: events, strip, panes, tree"
    Private Sub p_OnIdle(sender As Object, e As EventArgs)
        If b__Busy OrElse o__Clock.ElapsedMilliseconds < 200 Then Return
        b__Busy = True
        Try
            m__App.OnIdle()
            p_RefreshStrip()
            p_RefreshPanes()
            p_RefreshTree()
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
        Finally
            o__Clock.Restart()
            b__Busy = False
        End Try
    End Sub

    ''' <summary>One button per ribbon control the add-in added; state from QueryState.</summary>
    Private Sub p_RefreshStrip()
        Dim o_Controls As New List(Of MM.Control)()
        For Each m_Tab As MM.RibbonTab In m__App.Ribbon.Tabs
            For Each m_Group As MM.RibbonGroup In m_Tab.Groups
                o_Controls.AddRange(m_Group.GroupControls)
            Next
        Next
        If Not o_Controls.SequenceEqual(o__Buttons) Then
            o__Strip.Items.Clear()
            For Each m_Control In o_Controls
                Dim m_Command = m_Control.Command
                Dim o_Button As New ToolStripButton() With {.Tag = m_Command, .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText}
                If IO.File.Exists(m_Command.ImagePath) Then o_Button.Image = Image.FromFile(m_Command.ImagePath)
                AddHandler o_Button.Click, Sub() m_Command.Execute()
                o__Strip.Items.Add(o_Button)
            Next
            o__Buttons = o_Controls
        End If
        For Each o_Button As ToolStripButton In o__Strip.Items
            Dim m_Command = CType(o_Button.Tag, MM.Command)
            Dim b_Enabled, b_Checked As Boolean
            m_Command.QueryState(b_Enabled, b_Checked)
            Dim s_Caption = f_OneLine(m_Command.Caption)
            If o_Button.Text <> s_Caption Then o_Button.Text = s_Caption
            If o_Button.ToolTipText <> m_Command.ToolTip Then o_Button.ToolTipText = m_Command.ToolTip
            o_Button.Enabled = b_Enabled
            o_Button.Checked = b_Checked
        Next
    End Sub

    ''' <summary>One tab per task pane, showing the window whose handle the pane holds.</summary>
    Private Sub p_RefreshPanes()
        Dim m_Panes = m__App.TaskPanes.ToList()
        For Each o_Page In o__Panes.TabPages.Cast(Of TabPage)().ToList()
            If Not m_Panes.Contains(CType(o_Page.Tag, MM.TaskPane)) Then
                o_Page.Controls.Clear()
                o__Panes.TabPages.Remove(o_Page)
            End If
        Next
        For Each m_Pane In m_Panes
            Dim o_Page = o__Panes.TabPages.Cast(Of TabPage)().FirstOrDefault(Function(o) o.Tag Is m_Pane)
            If o_Page Is Nothing Then
                o_Page = New TabPage() With {.Tag = m_Pane}
                o__Panes.TabPages.Add(o_Page)
            End If
            Dim s_Caption = If(String.IsNullOrEmpty(m_Pane.TabCaption), m_Pane.Caption, m_Pane.TabCaption)
            If o_Page.Text <> s_Caption Then o_Page.Text = s_Caption
            ' The page's Name keeps the handle it shows.
            If o_Page.Name <> CStr(m_Pane.hWnd) Then
                o_Page.Name = CStr(m_Pane.hWnd)
                p_Dock(o_Page, m_Pane.hWnd)
            End If
            If m_Pane.Visible AndAlso o__Panes.SelectedTab IsNot o_Page Then o__Panes.SelectedTab = o_Page
        Next
        o__Split.Panel2Collapsed = m_Panes.Count = 0
    End Sub

    ''' <summary>Docks the add-in's window with this handle into the container.</summary>
    Private Sub p_Dock(o_Container As Control, i_HWnd As Integer)
        Dim o_Window = Control.FromHandle(New IntPtr(i_HWnd))
        If o_Window Is Nothing Then o__Windows.TryGetValue(i_HWnd, o_Window) Else o__Windows(i_HWnd) = o_Window
        If o_Window Is Nothing OrElse o_Window.Parent Is o_Container Then Return
        o_Container.Controls.Clear()
        Dim o_Form = TryCast(o_Window, Form)
        If o_Form IsNot Nothing Then
            o_Form.TopLevel = False
            o_Form.FormBorderStyle = FormBorderStyle.None
        End If
        o_Window.Dock = DockStyle.Fill
        o_Container.Controls.Add(o_Window)
        o_Window.Show()
    End Sub

    ''' <summary>Rebuilds the tree when the map's topics changed, then shows each topic's text and markers.</summary>
    Private Sub p_RefreshTree()
        Dim m_Doc = f_Doc()
        Dim o_Topics As New List(Of MM.Topic)()
        Dim o_Parents As New List(Of Integer)()
        If m_Doc IsNot Nothing Then
            p_Walk(m_Doc.CentralTopic, -1, o_Topics, o_Parents)
            For Each m_Topic As MM.Topic In m_Doc.FloatingTopics(False)
                p_Walk(m_Topic, -1, o_Topics, o_Parents)
            Next
        End If
        If m_Doc IsNot m__ShownDoc OrElse Not o_Topics.SequenceEqual(o__Topics) OrElse Not o_Parents.SequenceEqual(o__Parents) Then
            o__Tree.BeginUpdate()
            b__Syncing = True
            o__Tree.Nodes.Clear()
            o__Nodes = New List(Of TreeNode)()
            For i_Index = 0 To o_Topics.Count - 1
                Dim o_Node As New TreeNode() With {.Tag = o_Topics(i_Index)}
                If o_Parents(i_Index) < 0 Then o__Tree.Nodes.Add(o_Node) Else o__Nodes(o_Parents(i_Index)).Nodes.Add(o_Node)
                o__Nodes.Add(o_Node)
            Next
            o__Tree.ExpandAll()
            b__Syncing = False
            o__Tree.EndUpdate()
            m__ShownDoc = m_Doc
            o__Topics = o_Topics
            o__Parents = o_Parents
            Text = "Stand-in host" & If(m_Doc Is Nothing, "", " - " & m_Doc.Name)
        End If
        If m_Doc Is Nothing Then Return
        For Each o_Node In o__Nodes
            Dim m_Topic = CType(o_Node.Tag, MM.Topic)
            Dim s_Text = f_TopicText(m_Doc, m_Topic)
            If o_Node.Text <> s_Text Then o_Node.Text = s_Text
            Dim o_Back = If(m_Topic.FillColor.IsAutomatic, Color.Empty, Color.FromArgb(255, Color.FromArgb(m_Topic.FillColor.Value)))
            Dim o_Fore = If(m_Topic.TextColor.IsAutomatic, Color.Empty, Color.FromArgb(255, Color.FromArgb(m_Topic.TextColor.Value)))
            If o_Node.BackColor <> o_Back Then o_Node.BackColor = o_Back
            If o_Node.ForeColor <> o_Fore Then o_Node.ForeColor = o_Fore
        Next
        ' The tree follows selections that the add-in makes.
        If m_Doc.Selection.Count > 0 Then
            Dim i_Index = o__Topics.IndexOf(m_Doc.Selection.PrimaryTopic)
            If i_Index >= 0 AndAlso o__Tree.SelectedNode IsNot o__Nodes(i_Index) Then
                b__Syncing = True
                o__Tree.SelectedNode = o__Nodes(i_Index)
                b__Syncing = False
            End If
        End If
    End Sub

    Private Shared Sub p_Walk(m_Topic As MM.Topic, i_Parent As Integer, o_Topics As List(Of MM.Topic), o_Parents As List(Of Integer))
        o_Topics.Add(m_Topic)
        o_Parents.Add(i_Parent)
        Dim i_Me = o_Topics.Count - 1
        For Each m_Sub As MM.Topic In m_Topic.SubTopics(False)
            p_Walk(m_Sub, i_Me, o_Topics, o_Parents)
        Next
        For Each m_Callout As MM.Topic In m_Topic.CalloutTopics(False)
            p_Walk(m_Callout, i_Me, o_Topics, o_Parents)
        Next
    End Sub

    ''' <summary>Example: "Task A [P2] [50%] [2024-01-01..2024-02-01] {Bob} #Work (Flag) &lt;label&gt;".</summary>
    Private Shared Function f_TopicText(m_Doc As MM.Document, m_Topic As MM.Topic) As String
        Dim s_Text = f_OneLine(m_Topic.Text)
        With m_Topic.Task
            If .Priority <> MM.MmTaskPriority.mmTaskPriorityNone Then s_Text &= " [" & .Priority.ToString().Replace("mmTaskPriority", "P") & "]"
            If .Complete >= 0 Then s_Text &= " [" & .Complete & "%]"
            If f_HasDate(.StartDate) OrElse f_HasDate(.DueDate) Then s_Text &= " [" & f_Date(.StartDate) & ".." & f_Date(.DueDate) & "]"
            If .Resources <> "" Then s_Text &= " {" & .Resources & "}"
            If .Categories <> "" Then s_Text &= " #" & .Categories
        End With
        For Each m_Group As MM.MapMarkerGroup In m_Doc.MapMarkerGroups
            For Each m_Marker As MM.MapMarker In m_Group
                Select Case f_Kind(m_Group)
                    Case "I"
                        If f_HasIcon(m_Topic, m_Marker) Then s_Text &= " (" & m_Marker.Label & ")"
                    Case "L"
                        If m_Topic.TextLabels.ContainsTextLabel(m_Marker.Label) Then s_Text &= " <" & m_Marker.Label & ">"
                End Select
            Next
        Next
        If m_Topic.Filtered Then s_Text &= " [filtered]"
        Return s_Text
    End Function

    ''' <summary>The host's "no date" is 1899-12-30.</summary>
    Private Shared ReadOnly d_NoDate As New Date(1899, 12, 30)

    Private Shared Function f_HasDate(d_Date As Date) As Boolean
        Return d_Date > d_NoDate
    End Function

    Private Shared Function f_Date(d_Date As Date) As String
        Return If(f_HasDate(d_Date), d_Date.ToString("yyyy-MM-dd"), "")
    End Function

    Private Shared Function f_OneLine(s_Text As String) As String
        Return String.Join(" ", (If(s_Text, "")).Split({vbCr(0), vbLf(0)}, StringSplitOptions.RemoveEmptyEntries))
    End Function
#End Region

#Region "Markers"
    ''' <summary>P priority, C % complete, I icon, L text label, R resource, G category, F fill colour, T text colour.</summary>
    Private Shared Function f_Kind(m_Group As MM.MapMarkerGroup) As String
        Select Case m_Group.Type
            Case MM.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPriority : Return "P"
            Case MM.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPercentage : Return "C"
            Case MM.MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon, MM.MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon : Return "I"
            Case MM.MmMapMarkerGroupType.mmMapMarkerGroupTypeTag, MM.MmMapMarkerGroupType.mmMapMarkerGroupTypeTextMarker : Return "L"
            Case MM.MmMapMarkerGroupType.mmMapMarkerGroupTypeResource : Return "R"
            Case MM.MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel : Return "G"
            Case MM.MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor : Return "F"
            Case MM.MmMapMarkerGroupType.mmMapMarkerGroupTypeFontColor : Return "T"
        End Select
        Return ""
    End Function

    Private Shared Function f_HasIcon(m_Topic As MM.Topic, m_Marker As MM.MapMarker) As Boolean
        If m_Marker.Icon.Type = MM.MmIconType.mmIconTypeStock Then Return m_Topic.Icons.ContainsStockIcon(m_Marker.Icon.StockIcon)
        Return m_Topic.Icons.ContainsCustomIcon(m_Marker.Icon.CustomIconSignature)
    End Function

    ''' <summary>Edit > Marker: one submenu per marker group of the map, with its markers and Clear.</summary>
    Private Sub p_ListMarkers(o_Menu As ToolStripMenuItem)
        o_Menu.DropDownItems.Clear()
        Dim m_Doc = f_Doc()
        If m_Doc Is Nothing Then Return
        For Each m_Group As MM.MapMarkerGroup In m_Doc.MapMarkerGroups
            Dim m_G = m_Group
            Dim o_Group = f_Item(o_Menu, m_Group.Name, Nothing)
            Select Case f_Kind(m_Group)
                Case "P"
                    For i_Value = 1 To 9
                        Dim e_Priority = CType(i_Value, MM.MmTaskPriority)
                        f_Item(o_Group, "Priority " & i_Value, Sub() p_ForTopic(Sub(t) t.Task.Priority = e_Priority))
                    Next
                Case "C"
                    For Each i_Value In {0, 10, 25, 35, 50, 65, 75, 90, 100}
                        Dim i_V = i_Value
                        f_Item(o_Group, i_Value & "%", Sub() p_ForTopic(Sub(t) t.Task.Complete = i_V))
                    Next
                Case Else
                    For Each m_Marker As MM.MapMarker In m_Group
                        Dim m_M = m_Marker
                        f_Item(o_Group, m_Marker.Label, Sub() p_ForTopic(Sub(t) p_SetMarker(t, m_G, m_M)))
                    Next
            End Select
            f_Item(o_Group, "Clear", Sub() p_ForTopic(Sub(t) p_ClearMarkers(t, m_G)))
        Next
    End Sub

    Private Shared Sub p_SetMarker(m_Topic As MM.Topic, m_Group As MM.MapMarkerGroup, m_Marker As MM.MapMarker)
        If m_Group.MutuallyExclusive Then p_ClearMarkers(m_Topic, m_Group)
        Select Case f_Kind(m_Group)
            Case "I"
                If m_Marker.Icon.Type = MM.MmIconType.mmIconTypeStock Then m_Topic.Icons.AddStockIcon(m_Marker.Icon.StockIcon, False)
            Case "L" : m_Topic.TextLabels.AddTextLabel(m_Marker.Label, False)
            Case "R" : m_Topic.Task.Resources = f_ListAdd(m_Topic.Task.Resources, m_Marker.Label)
            Case "G" : m_Topic.Task.Categories = f_ListAdd(m_Topic.Task.Categories, m_Marker.Label)
            Case "F" : m_Topic.FillColor.Value = m_Marker.Color.Value
            Case "T" : m_Topic.TextColor.Value = m_Marker.Color.Value
        End Select
    End Sub

    Private Shared Sub p_ClearMarkers(m_Topic As MM.Topic, m_Group As MM.MapMarkerGroup)
        Select Case f_Kind(m_Group)
            Case "P" : m_Topic.Task.Priority = MM.MmTaskPriority.mmTaskPriorityNone
            Case "C" : m_Topic.Task.Complete = -1
            Case "F" : m_Topic.FillColor.SetAutomatic()
            Case "T" : m_Topic.TextColor.SetAutomatic()
        End Select
        For Each m_Marker As MM.MapMarker In m_Group
            Select Case f_Kind(m_Group)
                Case "I"
                    If m_Marker.Icon.Type = MM.MmIconType.mmIconTypeStock Then
                        m_Topic.Icons.RemoveStockIcon(m_Marker.Icon.StockIcon)
                    Else
                        m_Topic.Icons.RemoveCustomIcon(m_Marker.Icon.CustomIconSignature)
                    End If
                Case "L" : m_Topic.TextLabels.RemoveTextLabel(m_Marker.Label)
                Case "R" : m_Topic.Task.Resources = f_ListRemove(m_Topic.Task.Resources, m_Marker.Label)
                Case "G" : m_Topic.Task.Categories = f_ListRemove(m_Topic.Task.Categories, m_Marker.Label)
            End Select
        Next
    End Sub

    Private Shared Function f_ListAdd(s_List As String, s_Item As String) As String
        Return String.Join(", ", f_ListItems(s_List).Where(Function(s) s <> s_Item).Concat({s_Item}))
    End Function

    Private Shared Function f_ListRemove(s_List As String, s_Item As String) As String
        Return String.Join(", ", f_ListItems(s_List).Where(Function(s) s <> s_Item))
    End Function

    Private Shared Function f_ListItems(s_List As String) As IEnumerable(Of String)
        Return (If(s_List, "")).Split({","c, ";"c}).Select(Function(s) s.Trim()).Where(Function(s) s <> "")
    End Function
#End Region

#Region "Edits"
    Private Function f_Doc() As MM.Document
        Return If(m__App.Documents.Count > 0, m__App.ActiveDocument, Nothing)
    End Function

    Private Function f_Topic() As MM.Topic
        Return CType(o__Tree.SelectedNode?.Tag, MM.Topic)
    End Function

    Private Sub p_ForTopic(p_Edit As Action(Of MM.Topic))
        If f_Topic() IsNot Nothing Then p_Edit(f_Topic())
    End Sub

    Private Sub p_TreeSelected(sender As Object, e As TreeViewEventArgs)
        If Not b__Syncing AndAlso f_Topic() IsNot Nothing Then f_Doc().Selection.Set({f_Topic()})
    End Sub

    Private Sub p_AddSubTopic()
        Dim o_Box As New TextBox() With {.Text = "New topic", .Width = 300}
        If f_Topic() IsNot Nothing AndAlso f_Ask("Add subtopic", o_Box) Then f_Doc().Selection.Set({f_Topic().AddSubTopic(o_Box.Text)})
    End Sub

    Private Sub p_Rename()
        If f_Topic() Is Nothing Then Return
        Dim o_Box As New TextBox() With {.Text = f_Topic().Text, .Width = 300}
        If f_Ask("Rename", o_Box) Then f_Topic().Text = o_Box.Text
    End Sub

    Private Sub p_Delete()
        If f_Topic() IsNot Nothing AndAlso Not f_Topic().IsCentralTopic Then f_Topic().Delete()
    End Sub

    ''' <summary>Start and due date; an unticked box clears the date.</summary>
    Private Sub p_Dates()
        Dim m_Task = f_Topic()?.Task
        If m_Task Is Nothing Then Return
        Dim o_Start As New DateTimePicker() With {.ShowCheckBox = True, .Format = DateTimePickerFormat.Short}
        Dim o_Due As New DateTimePicker() With {.ShowCheckBox = True, .Format = DateTimePickerFormat.Short}
        If f_HasDate(m_Task.StartDate) Then o_Start.Value = m_Task.StartDate
        If f_HasDate(m_Task.DueDate) Then o_Due.Value = m_Task.DueDate
        o_Start.Checked = f_HasDate(m_Task.StartDate)
        o_Due.Checked = f_HasDate(m_Task.DueDate)
        If Not f_Ask("Task dates", New Label() With {.Text = "Start"}, o_Start, New Label() With {.Text = "Due"}, o_Due) Then Return
        m_Task.StartDate = If(o_Start.Checked, o_Start.Value.Date, d_NoDate)
        m_Task.DueDate = If(o_Due.Checked, o_Due.Value.Date, d_NoDate)
    End Sub

    ''' <summary>A small OK/Cancel dialog with the given controls stacked.</summary>
    Private Function f_Ask(s_Title As String, ParamArray a_Controls As Control()) As Boolean
        Using o_Dialog As New Form() With {.Text = s_Title, .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterParent,
                                            .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .MinimizeBox = False, .MaximizeBox = False}
            Dim o_Flow As New FlowLayoutPanel() With {.FlowDirection = FlowDirection.TopDown, .AutoSize = True}
            Dim o_OK As New Button() With {.Text = "OK", .DialogResult = DialogResult.OK}
            Dim o_Cancel As New Button() With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
            o_Flow.Controls.AddRange(a_Controls)
            o_Flow.Controls.AddRange({o_OK, o_Cancel})
            o_Dialog.Controls.Add(o_Flow)
            o_Dialog.AcceptButton = o_OK
            o_Dialog.CancelButton = o_Cancel
            Return o_Dialog.ShowDialog(Me) = DialogResult.OK
        End Using
    End Function
#End Region

#Region "Popup menu, options, maps"
    ''' <summary>The topic popup menu lists the controls registered in TopicPopupMenu.</summary>
    Private Sub p_PopupOpening(sender As Object, e As System.ComponentModel.CancelEventArgs)
        o__Popup.Items.Clear()
        p_AddMenuControls(o__Popup.Items, m__App.TopicPopupMenu.Controls)
        e.Cancel = f_Topic() Is Nothing OrElse o__Popup.Items.Count = 0
    End Sub

    Private Shared Sub p_AddMenuControls(o_Items As ToolStripItemCollection, m_Controls As MM.Controls_)
        For Each m_Control As MM.Control In m_Controls
            Dim m_Command = m_Control.Command
            Dim b_Enabled, b_Checked As Boolean
            m_Command.QueryState(b_Enabled, b_Checked)
            Dim o_Item As New ToolStripMenuItem(f_OneLine(m_Control.Caption)) With {.Enabled = b_Enabled, .Checked = b_Checked, .ToolTipText = m_Command.ToolTip}
            AddHandler o_Item.Click, Sub() m_Command.Execute()
            p_AddMenuControls(o_Item.DropDownItems, m_Control.Controls)
            o_Items.Add(o_Item)
        Next
    End Sub

    ''' <summary>Tools > Options: a page per option pane; InitializeData on open, ValidateData and Submit on OK.</summary>
    Private Sub p_Options()
        Using o_Dialog As New Form() With {.Text = "Options", .Size = New Size(620, 520), .StartPosition = FormStartPosition.CenterParent}
            Dim o_Tabs As New TabControl() With {.Dock = DockStyle.Fill}
            Dim o_Bar As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
            Dim o_Cancel As New Button() With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
            Dim o_OK As New Button() With {.Text = "OK"}
            o_Bar.Controls.AddRange({o_Cancel, o_OK})
            o_Dialog.Controls.Add(o_Tabs)
            o_Dialog.Controls.Add(o_Bar)
            o_Dialog.CancelButton = o_Cancel
            Dim m_Panes = m__App.OptionPanes.ToList()
            For Each m_Pane In m_Panes
                Dim o_Page As New TabPage(m_Pane.Title)
                o_Tabs.TabPages.Add(o_Page)
                p_Dock(o_Page, m_Pane.hWnd)
                m_Pane.RaiseInitializeData()
            Next
            AddHandler o_OK.Click, Sub()
                                       If Not m_Panes.All(Function(o) o.RaiseValidateData()) Then Return
                                       m_Panes.ForEach(Sub(o) o.RaiseSubmit())
                                       o_Dialog.DialogResult = DialogResult.OK
                                   End Sub
            ' Mono disables every other form while a dialog is modal, the docked pages too.
            AddHandler o_Dialog.Shown, Sub() o_Tabs.TabPages.Cast(Of TabPage)().SelectMany(Function(o) o.Controls.Cast(Of Control)()).ToList().ForEach(Sub(o) o.Enabled = True)
            o_Dialog.ShowDialog(Me)
            ' The add-in keeps its windows: take them out before the dialog goes.
            For Each o_Page As TabPage In o_Tabs.TabPages
                o_Page.Controls.Clear()
            Next
        End Using
    End Sub

    ''' <summary>Window menu: the open maps; picking one activates it.</summary>
    Private Sub p_ListMaps(o_Menu As ToolStripMenuItem)
        o_Menu.DropDownItems.Clear()
        For Each m_Doc As MM.Document In m__App.Documents
            Dim m_D = m_Doc
            f_Item(o_Menu, m_Doc.Name, Sub() m_D.Activate()).Checked = m_Doc Is f_Doc()
        Next
    End Sub

    Private Sub p_Open()
        ' The Open dialog here lists .xml maps first, unlike MindManager, whose own map files are
        ' .mmap.
        Using o_Dialog As New OpenFileDialog() With {.Filter = "Maps (*.xml)|*.xml|All files|*.*"}
            If o_Dialog.ShowDialog(Me) = DialogResult.OK Then m__App.Documents.Open(o_Dialog.FileName).Activate()
        End Using
    End Sub

    Private Sub p_Save(b_As As Boolean)
        Dim m_Doc = f_Doc()
        If m_Doc Is Nothing Then Return
        If Not b_As AndAlso m_Doc.FullName <> "" Then
            m_Doc.Save()
            Return
        End If
        ' Save As here offers only .xml maps, unlike MindManager, which saves its maps as .mmap
        ' files.
        Using o_Dialog As New SaveFileDialog() With {.Filter = "Maps (*.xml)|*.xml", .FileName = m_Doc.FullName}
            If o_Dialog.ShowDialog(Me) = DialogResult.OK Then m_Doc.SaveAs(o_Dialog.FileName)
        End Using
    End Sub

    ''' <summary>Closes the active map; the host makes another open map active.</summary>
    Private Sub p_CloseMap()
        f_Doc()?.Close()
    End Sub

    Private Shared Function f_Menu(o_Menu As MenuStrip, s_Text As String) As ToolStripMenuItem
        Dim o_Item As New ToolStripMenuItem(s_Text)
        o_Menu.Items.Add(o_Item)
        Return o_Item
    End Function

    Private Shared Function f_Item(o_Parent As ToolStripMenuItem, s_Text As String, p_Click As Action, Optional e_Keys As Keys = Keys.None) As ToolStripMenuItem
        Dim o_Item As New ToolStripMenuItem(s_Text) With {.ShortcutKeys = e_Keys}
        If p_Click IsNot Nothing Then AddHandler o_Item.Click, Sub() p_Click()
        o_Parent.DropDownItems.Add(o_Item)
        Return o_Item
    End Function
#End Region

End Class

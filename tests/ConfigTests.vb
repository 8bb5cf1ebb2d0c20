Imports Microsoft.Win32
Imports Mindjet.MindManager.Interop
Imports PowerMarkersMM9.Utilities

''' <summary>J20-J22: the configuration dialogue (frmConfig): OK, save as default, import.</summary>
Public Class ConfigTests

    Private Const T_DefconKey As String = HostSession.T_OptionsKey & "\DefconBehaviours"

    ''' <summary>The behaviour combo in the row of the group named s_Group (name, count, mutex, combo).</summary>
    Private Shared Function f_BehaviourCombo(ByVal o_Config As Form, ByVal s_Group As String) As ComboBox
        Dim o_Table As TableLayoutPanel = DirectCast(o_Config, PowerMarkersMM9.frmConfig).tblMarkerSet
        Dim o_Name As Label = o_Table.Controls.OfType(Of Label).First(Function(c) c.Text = s_Group)
        Return DirectCast(o_Table.Controls(o_Table.Controls.GetChildIndex(o_Name) + 3), ComboBox)
    End Function

    <Fact>
    Public Sub Configure_SetBehaviourAndOK_RenamesGroupWithSuffix()
        Using o_Host As New HostSession()
            Using o_Answerer As New ConfigModalAnswerer(
                    Function(o_Form)
                        f_BehaviourCombo(o_Form, "Fill Colors").SelectedItem = f_BehaviourToString(enumManagedBehaviour.mgb_OrderForwards)
                        DirectCast(o_Form, PowerMarkersMM9.frmConfig).btnOK.PerformClick()
                        Return DialogResult.None
                    End Function)
                o_Host.Command("Configure").Execute()
                Assert.Equal({"frmConfig"}, o_Answerer.Seen)
            End Using
            Assert.Contains("Fill Colors+", o_Host.Doc.MapMarkerGroups.Cast(Of MapMarkerGroup).Select(Function(g) g.Name))
        End Using
    End Sub

    <Fact>
    Public Sub SaveAsDefault_IsReadBack_AndManagesAMapWithoutItsOwnConfiguration()
        Registry.CurrentUser.DeleteSubKeyTree(T_DefconKey, False)
        Try
            Using o_Host As New HostSession()
                Using o_Answerer As New ConfigModalAnswerer(
                        Function(o_Form)
                            DirectCast(o_Form, PowerMarkersMM9.frmConfig).btnDefcon.PerformClick()
                            Return DialogResult.Cancel
                        End Function)
                    o_Host.Command("Configure").Execute()
                End Using
                ' Stored with the options: a new instance reads the sample's "Resources =" back.
                Assert.Equal(enumManagedBehaviour.mgb_Combining,
                             New PowerMarkersMM9.clsDefconBehaviours().Behaviour(MmMapMarkerGroupType.mmMapMarkerGroupTypeResource, "Resources"))

                ' A second map with a plain "Resources" group and no configuration of its own.
                Dim o_Map As Document = o_Host.App.Documents.Add()
                With o_Map.MapMarkerGroups.AddMarkerGroup("Resources", MmMapMarkerGroupType.mmMapMarkerGroupTypeResource)
                    .AddTextMarker("Alice")
                    .AddTextMarker("Bob")
                End With
                Dim o_Parent As Topic = o_Map.CentralTopic.AddSubTopic("Parent")
                o_Parent.AddSubTopic("Child").Task.Resources = "Bob"
                o_Map.Activate()

                Dim o_Enable As Command = o_Host.Command("Active")
                Dim b_Enabled, b_Checked As Boolean
                o_Enable.QueryState(b_Enabled, b_Checked)
                Assert.True(b_Enabled)
                o_Enable.Execute()
                Assert.Contains("Bob", o_Parent.Task.Resources)
            End Using
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(T_DefconKey, False)
            For Each s_Name As String In {"DefconRollupCT", "DefconIncludeFiltered", "DefconIncludeOrphans", "DefconIgnoreLegends"}
                HostSession.DeleteOption(s_Name)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub Import_AsksPerOrphanMarker_AddsTheAcceptedOne_AndSumsUp()
        Using o_Host As New HostSession()
            ' Orphans: resource "Dave" on two topics, a star icon on one.
            o_Host.Topic("API").Task.Resources = "Bob, Dave"
            o_Host.Topic("Dark mode").Task.Resources = "Carol, Dave"
            o_Host.Topic("Database").Icons.AddStockIcon(MmStockIcon.mmStockIconStar, False)
            Dim s_Markers As New List(Of String)
            Dim s_Summary As String = ""

            Using o_Answerer As New ConfigModalAnswerer(
                    Function(o_Form)
                        Select Case o_Form.GetType.Name
                            Case "frmConfig"
                                ' Clicked from the dialogue's own loop, so that the boxes it opens get answered.
                                o_Form.BeginInvoke(New Action(
                                    Sub()
                                        DirectCast(o_Form, PowerMarkersMM9.frmConfig).btnImport.PerformClick()
                                        o_Form.DialogResult = DialogResult.Cancel
                                    End Sub))
                                Return DialogResult.None
                            Case "frmImportMarker"
                                Dim o_Import As PowerMarkersMM9.frmImportMarker = DirectCast(o_Form, PowerMarkersMM9.frmImportMarker)
                                s_Markers.Add(o_Import.lblMarkerName.Text)
                                If o_Import.lblMarkerName.Text = "Dave" Then o_Import.btnImport.PerformClick() Else o_Import.btnSkipMarker.PerformClick()
                                Return DialogResult.None
                            Case Else
                                s_Summary = ConfigModalAnswerer.f_Text(o_Form)
                                Return DialogResult.OK
                        End Select
                    End Function)
                o_Host.Command("Configure").Execute()
                ' Confirmation (message 226), one prompt per marker, then the summary.
                Assert.Equal({"frmConfig", "MessageBoxForm", "frmImportMarker", "frmImportMarker", "MessageBoxForm"}, o_Answerer.Seen)
            End Using

            Assert.Equal({"Dave", ""}, s_Markers)
            Assert.Contains("1 markers imported.", s_Summary)
            Assert.Contains("1 markers on legacy topics were not imported.", s_Summary)
            Dim o_Resources As MapMarkerGroup = o_Host.Doc.MapMarkerGroups.Cast(Of MapMarkerGroup).First(Function(g) g.Name = "Resources =")
            Assert.Contains("Dave", o_Resources.Cast(Of MapMarker).Select(Function(m) m.Label))
        End Using
    End Sub

End Class

''' <summary>
''' Like ModalAnswerer, but answers a form again each time it is shown (frmImportMarker is shown
''' once per marker), and an answer of None leaves the form to close itself (a button was clicked).
''' Seen holds the type names in the order answered.
''' </summary>
Friend Class ConfigModalAnswerer
    Implements IDisposable

    Private WithEvents o_Timer As New Timer With {.Interval = 100}
    Private ReadOnly f_Answer As Func(Of Form, DialogResult)
    Private ReadOnly o_Showing As New HashSet(Of Form)
    Friend ReadOnly Seen As New List(Of String)

    Friend Sub New(ByVal f_AnswerFor As Func(Of Form, DialogResult))
        f_Answer = f_AnswerFor
        o_Timer.Start()
    End Sub

    ''' <summary>The text of a message box (Mono keeps it in a private field), else the caption.</summary>
    Friend Shared Function f_Text(ByVal o_Form As Form) As String
        Dim o_Field As Reflection.FieldInfo = o_Form.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return If(o_Field Is Nothing, o_Form.Text, CStr(o_Field.GetValue(o_Form)))
    End Function

    Private Sub o_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles o_Timer.Tick
        For Each o_Form As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToList()
            If o_Form.Modal AndAlso o_Form.Visible AndAlso o_Showing.Add(o_Form) Then
                AddHandler o_Form.VisibleChanged, AddressOf p_Hidden
                Seen.Add(o_Form.GetType.Name)
                Dim e_Result As DialogResult = f_Answer(o_Form)
                If e_Result <> DialogResult.None Then o_Form.DialogResult = e_Result
            End If
        Next
    End Sub

    Private Sub p_Hidden(ByVal sender As Object, ByVal e As EventArgs)
        Dim o_Form As Form = DirectCast(sender, Form)
        If Not o_Form.Visible Then
            RemoveHandler o_Form.VisibleChanged, AddressOf p_Hidden
            o_Showing.Remove(o_Form)
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        o_Timer.Stop()
        o_Timer.Dispose()
    End Sub

End Class

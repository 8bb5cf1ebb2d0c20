Imports Microsoft.Win32
Imports Mindjet.MindManager.Interop
Imports PowerMarkersMM9.Utilities

''' <summary>J20-J22: the configuration dialogue (frmConfig): OK, save as default, import.</summary>
Public Class ConfigTests

    ''' <summary>
    ''' The saved default behaviours sit in their own subkey under the options key, so one tree
    ''' delete removes them all, while the four map flags are separate options deleted one by one.
    ''' </summary>
    Private Const T_DefconKey As String = HostSession.T_OptionsKey & "\DefconBehaviours"

    ''' <summary>The behaviour combo in the row of the group named s_Group (name, count, mutex, combo).</summary>
    Private Shared Function f_BehaviourCombo(ByVal o_Config As Form, ByVal s_Group As String) As ComboBox
        ' DirectCast throws if the dialogue is not frmConfig, so a wrong form fails the test
        ' instead of being edited.
        Dim o_Table As TableLayoutPanel = DirectCast(o_Config, PowerMarkersMM9.frmConfig).tblMarkerSet
        Dim o_Name As Label = o_Table.Controls.OfType(Of Label).First(Function(c) c.Text = s_Group)
        ' Each group's row puts its name label, count, mutex and combo at consecutive child
        ' indices, so the combo is three places after the label; a label at index 8 gives the
        ' combo at 11. First throws if no label carries s_Group's text.
        Return DirectCast(o_Table.Controls(o_Table.Controls.GetChildIndex(o_Name) + 3), ComboBox)
    End Function

    ''' <summary>Removes the saved default configuration: its behaviours and its four map flags.</summary>
    Private Shared Sub p_ClearDefaults()
        ' With False a missing key raises no error, so clearing works before anything was saved as
        ' well as after.
        Registry.CurrentUser.DeleteSubKeyTree(T_DefconKey, False)
        For Each s_Name As String In {"DefconRollupCT", "DefconIncludeFiltered", "DefconIncludeOrphans", "DefconIgnoreLegends"}
            HostSession.DeleteOption(s_Name)
        Next
    End Sub

    <Fact>
    Public Sub Configure_SetBehaviourAndOK_RenamesGroupWithSuffix()
        Using o_Host As New HostSession()
            Using o_Answerer As New ModalAnswerer(
                    Function(o_Form)
                        ' The handler edits the dialogue and clicks OK itself, so the outcome
                        ' comes from the dialogue's own button rather than from the returned
                        ' result.
                        f_BehaviourCombo(o_Form, "Fill Colors").SelectedItem = f_BehaviourToString(enumManagedBehaviour.mgb_OrderForwards)
                        DirectCast(o_Form, PowerMarkersMM9.frmConfig).btnOK.PerformClick()
                        Return DialogResult.None
                    End Function)
                o_Host.Command("Configure").Execute()
                ' Only frmConfig is expected to appear: committing this change raises no further
                ' box.
                Assert.Equal({"frmConfig"}, o_Answerer.Seen.Select(Function(f) f.GetType.Name))
            End Using
            ' After OK the group's name is expected to carry the "+" suffix for the behaviour that
            ' was chosen.
            Assert.Contains("Fill Colors+", o_Host.Doc.MapMarkerGroups.Cast(Of MapMarkerGroup).Select(Function(g) g.Name))
        End Using
    End Sub

    <Fact>
    Public Sub SaveAsDefault_IsReadBack_AndManagesAMapWithoutItsOwnConfiguration()
        ' Clearing first keeps this test free of defaults from an earlier run, and the Finally
        ' clears again for the tests after it.
        p_ClearDefaults()
        Try
            Using o_Host As New HostSession()
                Using o_Answerer As New ModalAnswerer(
                        Function(o_Form)
                            ' Save as default is clicked and the dialogue is then cancelled; the
                            ' assertion below shows that the defaults were stored even though the
                            ' dialogue was cancelled.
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
                ' A plain "Resources" group with no suffix and no configuration of its own, so the
                ' map can only follow the saved defaults.
                With o_Map.MapMarkerGroups.AddMarkerGroup("Resources", MmMapMarkerGroupType.mmMapMarkerGroupTypeResource)
                    .AddTextMarker("Alice")
                    .AddTextMarker("Bob")
                End With
                Dim o_Parent As Topic = o_Map.CentralTopic.AddSubTopic("Parent")
                ' Bob is set only on the child. The parent is expected to gain Bob once Active
                ' runs, which requires the saved Combining behaviour for "Resources".
                o_Parent.AddSubTopic("Child").Task.Resources = "Bob"
                o_Map.Activate()

                Dim o_Enable As Command = o_Host.Command("Active")
                Dim b_Enabled, b_Checked As Boolean
                ' QueryState returns through its ByRef arguments; Active must be enabled on this
                ' map for the run below to count.
                o_Enable.QueryState(b_Enabled, b_Checked)
                Assert.True(b_Enabled)
                o_Enable.Execute()
                Assert.Contains("Bob", o_Parent.Task.Resources)
            End Using
        Finally
            p_ClearDefaults()
        End Try
    End Sub

    ''' <summary>
    ''' OK on a map that follows the default configuration stores the map flags that the dialogue
    ''' shows, so they are read back when it opens again.
    ''' </summary>
    <Fact>
    Public Sub ConfigureOK_OnAMapFollowingTheDefaults_KeepsItsMapFlags()
        p_ClearDefaults()
        Try
            Using o_Host As New HostSession()
                ' These defaults are set directly in the options rather than through the dialogue:
                ' roll-up and include-filtered on, ignore-legends off, plus one saved behaviour.
                With o_Options
                    .DefconRollupCT = True
                    .DefconIncludeFiltered = True
                    .DefconIgnoreLegends = False
                    .DefconBehaviours.Add(MmMapMarkerGroupType.mmMapMarkerGroupTypeResource, "Resources", enumManagedBehaviour.mgb_Combining)
                    .DefconBehaviours.Save()
                End With
                Dim o_Map As Document = o_Host.App.Documents.Add()
                o_Map.MapMarkerGroups.AddMarkerGroup("Resources", MmMapMarkerGroupType.mmMapMarkerGroupTypeResource).AddTextMarker("Bob")
                o_Map.Activate()
                Dim b_Flags() As Boolean = Nothing
                Using o_Answerer As New ModalAnswerer(
                        Function(o_Form)
                            Dim o_Config As PowerMarkersMM9.frmConfig = DirectCast(o_Form, PowerMarkersMM9.frmConfig)
                            ' Once flags are recorded, any further frmConfig is cancelled, so only
                            ' the first dialogue after each reset is read and edited.
                            If b_Flags IsNot Nothing Then Return DialogResult.Cancel
                            b_Flags = {o_Config.chkRollupCT.Checked, o_Config.chkIncludeFiltered.Checked, o_Config.chkIgnoreLegends.Checked}
                            ' Switching the behaviour gives OK an edit to commit on this map.
                            f_BehaviourCombo(o_Form, "Resources").SelectedItem = f_BehaviourToString(enumManagedBehaviour.mgb_Unmanaged)
                            o_Config.btnOK.PerformClick()
                            Return DialogResult.None
                        End Function)
                    o_Host.Command("Configure").Execute()
                    ' The first opening shows the defaults, {True, True, False}.
                    Assert.Equal({True, True, False}, b_Flags)
                    ' Resetting b_Flags lets the second opening record again, so the assertion
                    ' after it checks what OK stored for this map.
                    b_Flags = Nothing
                    o_Host.Command("Configure").Execute()
                End Using
                Assert.Equal({True, True, False}, b_Flags)
            End Using
        Finally
            p_ClearDefaults()
        End Try
    End Sub

    ''' <summary>Cancel with edits asks once; Cancel on the question keeps the dialogue open, No then closes it.</summary>
    <Fact>
    Public Sub ConfigureCancel_AsksOnce_AndCancelOnTheQuestionKeepsTheDialogueOpen()
        Using o_Host As New HostSession()
            ' Counts the question boxes: the first is answered Cancel and any later one No.
            Dim i_Questions As Integer = 0
            Dim b_StayedOpen As Boolean = False
            Using o_Answerer As New ModalAnswerer(
                    Function(o_Form)
                        ' Any form that is not frmConfig is treated as the question about
                        ' discarding edits.
                        If TypeOf o_Form IsNot PowerMarkersMM9.frmConfig Then
                            i_Questions += 1
                            Return If(i_Questions = 1, DialogResult.Cancel, DialogResult.No)
                        End If
                        f_BehaviourCombo(o_Form, "Fill Colors").SelectedItem = f_BehaviourToString(enumManagedBehaviour.mgb_OrderForwards)
                        ' Clicked from the dialogue's own loop, so that the question gets answered.
                        o_Form.BeginInvoke(New Action(
                            Sub()
                                DirectCast(o_Form, PowerMarkersMM9.frmConfig).btnCancel.PerformClick()
                                ' Whether the dialogue is still visible after the first Cancel
                                ' shows that answering Cancel kept it open. Only then is Cancel
                                ' clicked again, raising the second question, which is answered No
                                ' and closes it.
                                b_StayedOpen = o_Form.Visible
                                If b_StayedOpen Then DirectCast(o_Form, PowerMarkersMM9.frmConfig).btnCancel.PerformClick()
                            End Sub))
                        Return DialogResult.None
                    End Function)
                o_Host.Command("Configure").Execute()
            End Using
            Assert.True(b_StayedOpen)
            ' Two questions in all: one per Cancel click, so the question is asked once per click.
            Assert.Equal(2, i_Questions)
        End Using
    End Sub

    <Fact>
    Public Sub Import_AsksPerOrphanMarker_AddsTheAcceptedOne_AndSumsUp()
        Using o_Host As New HostSession()
            ' Orphans: resource "Dave" on two topics, a star icon on one.
            o_Host.Topic("API").Task.Resources = "Bob, Dave"
            o_Host.Topic("Dark mode").Task.Resources = "Carol, Dave"
            o_Host.Topic("Database").Icons.AddStockIcon(MmStockIcon.mmStockIconStar, False)
            ' The label of each marker the import prompts for, in order.
            Dim s_Markers As New List(Of String)
            Dim s_Summary As String = ""

            Using o_Answerer As New ModalAnswerer(
                    Function(o_Form)
                        Select Case o_Form.GetType.Name
                            Case "frmConfig"
                                ' Clicked from the dialogue's own loop, so that the boxes it opens get answered.
                                o_Form.BeginInvoke(New Action(
                                    Sub()
                                        DirectCast(o_Form, PowerMarkersMM9.frmConfig).btnImport.PerformClick()
                                        ' Once the import has returned, the configuration dialogue
                                        ' is closed by setting its result.
                                        o_Form.DialogResult = DialogResult.Cancel
                                    End Sub))
                                Return DialogResult.None
                            Case "frmImportMarker"
                                Dim o_Import As PowerMarkersMM9.frmImportMarker = DirectCast(o_Form, PowerMarkersMM9.frmImportMarker)
                                s_Markers.Add(o_Import.lblMarkerName.Text)
                                ' Only "Dave" is accepted and every other prompt is skipped; the
                                ' star icon's prompt is expected to show an empty label.
                                If o_Import.lblMarkerName.Text = "Dave" Then o_Import.btnImport.PerformClick() Else o_Import.btnSkipMarker.PerformClick()
                                Return DialogResult.None
                            Case Else
                                ' Every other form is a message box. Its text overwrites
                                ' s_Summary, so the last box seen, the summary, is what remains.
                                s_Summary = ModalAnswerer.f_Text(o_Form)
                                Return DialogResult.OK
                        End Select
                    End Function)
                o_Host.Command("Configure").Execute()
                ' Confirmation (message 226), one prompt per marker, then the summary.
                Assert.Equal({"frmConfig", "MessageBoxForm", "frmImportMarker", "frmImportMarker", "MessageBoxForm"}, o_Answerer.Seen.Select(Function(f) f.GetType.Name))
            End Using

            ' Dave is prompted once even though he is on two topics, and the star comes after him.
            Assert.Equal({"Dave", ""}, s_Markers)
            Assert.Contains("1 markers imported.", s_Summary)
            ' The skipped star icon is counted among the markers that were not imported.
            Assert.Contains("1 markers on legacy topics were not imported.", s_Summary)
            ' The accepted marker is expected in the group named "Resources =", and First throws
            ' if that group does not exist.
            Dim o_Resources As MapMarkerGroup = o_Host.Doc.MapMarkerGroups.Cast(Of MapMarkerGroup).First(Function(g) g.Name = "Resources =")
            Assert.Contains("Dave", o_Resources.Cast(Of MapMarker).Select(Function(m) m.Label))
        End Using
    End Sub

End Class

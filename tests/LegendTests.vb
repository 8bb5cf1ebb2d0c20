Imports Mindjet.MindManager.Interop

''' <summary>J37: active legends through the add-in's topic popup commands.</summary>
Public Class LegendTests

    ''' <summary>
    ''' The captions of the host's topic popup menu, in menu order.
    ''' </summary>
    Private Shared Function f_PopupCaptions(ByVal o_Host As HostSession) As String()
        Return o_Host.App.TopicPopupMenu.Controls.Select(Function(c) c.Command.Caption).ToArray()
    End Function

    ''' <summary>
    ''' First throws if no popup command has that caption.
    ''' </summary>
    Private Shared Function f_PopupCommand(ByVal o_Host As HostSession, ByVal s_Caption As String) As Command
        Return o_Host.App.TopicPopupMenu.Controls.First(Function(c) c.Command.Caption = s_Caption).Command
    End Function

    ''' <summary>
    ''' Connecting adds exactly these two popup commands in this order, and disconnecting removes
    ''' them. Reconnecting afterwards lets Dispose disconnect a connected add-in.
    ''' </summary>
    <Fact>
    Public Sub PopupCommands_ComeAndGoWithTheAddIn()
        Using o_Host As New HostSession()
            Assert.Equal({"Insert legends", "Apply legend"}, f_PopupCaptions(o_Host))
            o_Host.Disconnect()
            Assert.Empty(f_PopupCaptions(o_Host))
            o_Host.Connect()
        End Using
    End Sub

    <Fact>
    Public Sub InsertLegends_UnderSelectedTopic_ThenAnEditedLegendIsAppliedToItsGroup()
        Using o_Host As New HostSession()
            Dim o_Parent As Topic = o_Host.Topic("Ideas")
            o_Host.Doc.Selection.Set({o_Parent})
            ' The legends are inserted as subtopics of the single selected topic, Ideas.
            f_PopupCommand(o_Host, "Insert legends").Execute()

            ' One group legend per marker group, each with a subtopic per marker carrying it.
            Dim o_Legends As List(Of Topic) = o_Parent.SubTopics(False).Cast(Of Topic).Where(Function(t) PowerMarkersMM9.Utilities.o_ActiveLegends.IsGroupLegend(t)).ToList()
            ' There is one group legend for each marker group in the map.
            Assert.Equal(o_Host.Doc.MapMarkerGroups.Count, o_Legends.Count)
            Dim o_Fill As Topic = o_Legends.First(Function(t) t.Text = "Fill Colors")
            Assert.Equal({"Red", "Green", "Yellow"}, o_Fill.SubTopics(False).Cast(Of Topic).Select(Function(t) t.Text).ToArray())
            ' The legend's first marker subtopic carries that marker's fill colour.
            Assert.Equal(&HFFFFC0C0, o_Fill.SubTopics(False).Cast(Of Topic).First().FillColor.Value)

            ' "+" on the legend: its group becomes ordered, and the legend shows the clean name again.
            o_Fill.Text = "Fill Colors +"
            o_Host.Doc.Selection.Set({o_Fill})
            Dim b_Enabled, b_Checked As Boolean
            Dim o_Apply As Command = f_PopupCommand(o_Host, "Apply legend")
            ' The command must report itself enabled for the selected legend before it is
            ' executed.
            o_Apply.QueryState(b_Enabled, b_Checked)
            Assert.True(b_Enabled)
            o_Apply.Execute()
            ' The group is renamed with "+" attached and no space, while the legend's text loses
            ' its " +".
            Assert.Contains("Fill Colors+", o_Host.Doc.MapMarkerGroups.Cast(Of MapMarkerGroup).Select(Function(g) g.Name))
            Assert.Equal("Fill Colors", o_Fill.Text)
        End Using
    End Sub

End Class

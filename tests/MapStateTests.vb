Imports Mindjet.MindManager.Interop

''' <summary>J17-J19: per-map state follows the active document and comes back when a map is opened.</summary>
Public Class MapStateTests

    <Fact>
    Public Sub OpenMapWithBaseline_AsksForDate_ShiftsTaskDates_RemovesAttributes()
        Using o_Host As New HostSession(b_Connect:=False)
            Dim o_Attributes As Attributes_ = o_Host.Doc.CentralTopic.Attributes("PowerMarkers")
            o_Attributes.SetAttributeValue("Baseline.Date", "2020-01-01")
            o_Attributes.SetAttributeValue("Baseline.Format", "yyyy-MM-dd")
            o_Attributes.SetAttributeValue("Baseline.Prompt", "When does the project start?")
            o_Host.Topic("API").Task.StartDate = #1/6/2020#
            o_Host.Topic("API").Task.DueDate = #1/15/2020#
            Dim s_Prompt As String = ""

            Using o_Answerer As New ModalAnswerer(
                    Function(o_Form)
                        Dim o_Picker As PowerMarkersMM9.frmDatePicker = DirectCast(o_Form, PowerMarkersMM9.frmDatePicker)
                        s_Prompt = o_Picker.Prompt
                        o_Picker.TargetDate = #6/1/2024#
                        Return DialogResult.OK
                    End Function)
                ' The add-in registers the open map when it loads, and the map's state is restored.
                o_Host.Connect()
                Assert.Single(o_Answerer.Seen)
            End Using

            Assert.Equal("When does the project start?", s_Prompt)
            ' A task with both dates keeps both, each moved by the same baseline.
            Assert.Equal({#6/6/2024#, #6/15/2024#}, {o_Host.Topic("API").Task.StartDate, o_Host.Topic("API").Task.DueDate})
            For Each s_Name As String In {"Baseline.Date", "Baseline.Format", "Baseline.Prompt"}
                Assert.False(o_Attributes.HasAttribute(s_Name), s_Name)
            Next
        End Using
    End Sub

    ''' <summary>Only maps are managed: a template with baseline attributes keeps its dates and attributes.</summary>
    <Fact>
    Public Sub OpenTemplateWithBaseline_KeepsItsDatesAndAttributes()
        Using o_Host As New HostSession(b_Connect:=False)
            Dim o_Attributes As Attributes_ = o_Host.Doc.CentralTopic.Attributes("PowerMarkers")
            o_Attributes.SetAttributeValue("Baseline.Date", "2020-01-01")
            o_Attributes.SetAttributeValue("Baseline.Format", "yyyy-MM-dd")
            o_Host.Topic("API").Task.StartDate = #1/6/2020#
            o_Host.Topic("API").Task.DueDate = #1/15/2020#
            o_Host.Doc.SaveAs(IO.Path.Combine(o_Host.Home, "Sample.mmat"))
            o_Host.Connect()

            Assert.Equal({#1/6/2020#, #1/15/2020#}, {o_Host.Topic("API").Task.StartDate, o_Host.Topic("API").Task.DueDate})
            Assert.True(o_Attributes.HasAttribute("Baseline.Date"))
            Assert.True(o_Attributes.HasAttribute("Baseline.Format"))
        End Using
    End Sub

    <Fact>
    Public Sub ActiveModeFollowsTheActiveMap_AndComesBackWhenTheMapIsReopened()
        Using o_Host As New HostSession()
            Dim o_Enable As Command = o_Host.Command("Active")
            Dim b_Enabled, b_Checked As Boolean
            o_Enable.Execute()

            ' A new map has no configuration: Enable is off there, and on again back on the first map.
            Dim o_Other As Document = o_Host.App.Documents.Add()
            o_Other.Activate()
            o_Enable.QueryState(b_Enabled, b_Checked)
            Assert.False(b_Enabled)
            Assert.False(b_Checked)
            o_Host.Doc.Activate()
            o_Enable.QueryState(b_Enabled, b_Checked)
            Assert.True(b_Checked)

            ' Saved in active mode, closed and opened again: the markers are recomputed.
            Dim s_Path As String = o_Host.Doc.FullName
            o_Host.Doc.Save()
            o_Host.Doc.Close()
            Dim o_Reopened As Document = o_Host.App.Documents.Open(s_Path)
            o_Reopened.Activate()
            o_Enable.QueryState(b_Enabled, b_Checked)
            Assert.True(b_Checked)
            Dim o_Build As Topic = o_Reopened.Range(MmRange.mmRangeAllTopics, True).Cast(Of Topic).First(Function(t) t.Text = "Build")
            Assert.Equal(MmTaskPriority.mmTaskPriority3, o_Build.Task.Priority)
        End Using
    End Sub

End Class

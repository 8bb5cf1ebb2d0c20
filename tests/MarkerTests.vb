Imports Mindjet.MindManager.Interop

''' <summary>J13-J16, J23: managed markers rolled up to parent topics.</summary>
Public Class MarkerTests

    ''' <summary>
    ''' Active toggles: the first execution enables and rolls markers up, and the second disables
    ''' and removes the rolled-up markers.
    ''' </summary>
    <Fact>
    Public Sub Enable_RollsMarkersUpToParents_DisableRemovesThem_UndoRestores()
        Using o_Host As New HostSession()
            Dim o_Enable As Command = o_Host.Command("Active")
            o_Enable.Execute()

            Dim b_Enabled, b_Checked As Boolean
            o_Enable.QueryState(b_Enabled, b_Checked)
            Assert.True(b_Checked)
            ' "Priority +": first wins, so Build gets its children's best priority 3.
            Assert.Equal(MmTaskPriority.mmTaskPriority3, o_Host.Topic("Build").Task.Priority)
            ' Design gets priority 1 and both resources rolled up from below it.
            Assert.Equal(MmTaskPriority.mmTaskPriority1, o_Host.Topic("Design").Task.Priority)
            Assert.Contains("Alice", o_Host.Topic("Design").Task.Resources)
            Assert.Contains("Bob", o_Host.Topic("Design").Task.Resources)

            ' The second execution turns active mode off again.
            o_Enable.Execute()
            Assert.Equal(MmTaskPriority.mmTaskPriorityNone, o_Host.Topic("Build").Task.Priority)
            ' Markers set by hand stay.
            Assert.Equal(MmTaskPriority.mmTaskPriority4, o_Host.Topic("Frontend").Task.Priority)

            ' A single Undo returns True and brings back the rolled-up priority on Build.
            Assert.True(o_Host.Doc.Undo())
            Assert.Equal(MmTaskPriority.mmTaskPriority3, o_Host.Topic("Build").Task.Priority)
        End Using
    End Sub

End Class

Imports Mindjet.MindManager.Interop

''' <summary>J24: a roll-up that would replace a marker set by hand asks first (frmOverwrite).</summary>
Public Class DialogTests

    <Fact>
    Public Sub Enable_OverHandSetMarker_AsksFirst_CancelStopsRun_YesReplaces()
        HostSession.SetOption("WarnBeforeOverwrite", 1)
        Try
            Using o_Host As New HostSession()
                ' Build's children roll priority 3 up ("Priority +"); 7 was set by hand.
                o_Host.Topic("Build").Task.Priority = MmTaskPriority.mmTaskPriority7
                Dim o_Enable As Command = o_Host.Command("Active")
                Dim b_Enabled, b_Checked As Boolean
                Dim s_Header As String = "", s_Body As String = ""

                Using o_Answerer As New ModalAnswerer(
                        Function(o_Form)
                            Dim o_Overwrite As PowerMarkersMM9.frmOverwrite = DirectCast(o_Form, PowerMarkersMM9.frmOverwrite)
                            s_Header = o_Overwrite.HeaderText
                            s_Body = o_Overwrite.BodyText
                            Return DialogResult.Cancel
                        End Function)
                    o_Enable.Execute()
                    Assert.Single(o_Answerer.Seen)
                End Using
                ' Messages 401 and 402: the group's type, clean name, the incoming marker and the topic.
                Assert.StartsWith("Replace a ", s_Header)
                Assert.Contains("""Priority""", s_Body)
                Assert.Contains("""Build""", s_Body)
                Assert.Contains("Priority 7", s_Body)  ' %3% is the marker the topic holds now
                o_Enable.QueryState(b_Enabled, b_Checked)
                Assert.False(b_Checked)
                Assert.Equal(MmTaskPriority.mmTaskPriority7, o_Host.Topic("Build").Task.Priority)

                Using o_Answerer As New ModalAnswerer(Function(o_Form) DialogResult.Yes)
                    o_Enable.Execute()
                    Assert.IsType(Of PowerMarkersMM9.frmOverwrite)(Assert.Single(o_Answerer.Seen))
                End Using
                o_Enable.QueryState(b_Enabled, b_Checked)
                Assert.True(b_Checked)
                Assert.Equal(MmTaskPriority.mmTaskPriority3, o_Host.Topic("Build").Task.Priority)
            End Using
        Finally
            HostSession.DeleteOption("WarnBeforeOverwrite")
        End Try
    End Sub

End Class

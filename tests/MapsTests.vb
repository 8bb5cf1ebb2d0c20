Imports Mindjet.MindManager.Interop

''' <summary>J17: the add-in follows the host's active document.</summary>
Public Class MapsTests

    ''' <summary>
    ''' Closing the active map while another stays open: until the host activates the other one
    ''' (it does so after the close), the add-in must not keep the destroyed map as its active map.
    ''' </summary>
    <Fact>
    Public Sub CloseActiveMap_LeavesNoDestroyedActiveMap_ThenFollowsTheOtherMap()
        Using o_Host As New HostSession()
            Dim m_Other As Document = o_Host.App.Documents.Add()
            o_Host.Doc.Activate()
            Dim o_Closed As Object = PowerMarkersMM9.Utilities.o_Maps.ActiveMap
            Assert.Same(o_Host.Doc, PowerMarkersMM9.Utilities.o_Maps.ActiveMap.Document)

            Dim o_During As Object = Nothing
            Dim x_During As Exception = Nothing
            Dim b_Enabled, b_Checked As Boolean
            Dim m_Closed As [Event] = o_Host.App.Events.AddDocumentEvent(MmEventFlag.mmEventFlagDocumentClosed, False, True)
            AddHandler m_Closed.Fire, Sub()
                                          o_During = PowerMarkersMM9.Utilities.o_Maps.ActiveMap
                                          Try
                                              o_Host.Command("Active").QueryState(b_Enabled, b_Checked)
                                              o_Host.Command("Update").QueryState(b_Enabled, b_Checked)
                                              o_Host.Idle()
                                          Catch x_Exception As Exception
                                              x_During = x_Exception
                                          End Try
                                      End Sub
            o_Host.Doc.Close()

            Assert.Null(x_During)
            Assert.NotSame(o_Closed, o_During)
            Assert.Same(m_Other, PowerMarkersMM9.Utilities.o_Maps.ActiveMap.Document)
        End Using
    End Sub

End Class

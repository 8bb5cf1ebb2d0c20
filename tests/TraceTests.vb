Imports Mindjet.MindManager.Interop

''' <summary>
''' J5: the trace pane and its commands. The add-in opens it only for a diagnostic licence key, which
''' is never made here, so the test creates it as OnConnection does behind that check.
''' </summary>
Public Class TraceTests

    ''' <summary>
    ''' Raises the button's Click. PerformClick would do nothing: the host stand-in has no window
    ''' here, so the page in its pane is never shown.
    ''' </summary>
    Private Shared Sub p_Click(ByVal o_Button As Button)
        GetType(Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(o_Button, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub TracePane_ShowsTraceLines_AndRunsTypedCommands()
        Using o_Host As New HostSession()
            Dim o_Trace As New PowerMarkersMM9.clsTracePane()
            PowerMarkersMM9.Utilities.o_Trace = o_Trace
            Try
                o_Trace.Activated = True
                o_Trace.Visible = True
                Dim o_Pane As Mindjet.MindManager.Interop.TaskPane = o_Host.App.TaskPanes.Cast(Of Mindjet.MindManager.Interop.TaskPane).Single(Function(p) p.Caption = "PowerMarkers trace")
                Dim o_Page As PowerMarkersMM9.frmTrace = DirectCast(Windows.Forms.Control.FromHandle(New IntPtr(o_Pane.hWnd)), PowerMarkersMM9.frmTrace)

                ' Each line written reselects the active document (the SetFocus Declare).
                PowerMarkersMM9.Utilities.p_Trace(PowerMarkersMM9.clsTracePane.enumTraceLevel.trl_Normal, "first line")
                PowerMarkersMM9.Utilities.p_Trace(PowerMarkersMM9.clsTracePane.enumTraceLevel.trl_Normal, "first line")
                Assert.Contains("first line (x2)", o_Page.txtTrace.Text)

                o_Page.TxtCommand.Text = "118"
                p_Click(o_Page.BtnCommand)
                Assert.Contains("Current calendar", o_Page.txtTrace.Text)
                o_Page.TxtCommand.Text = "Help"
                p_Click(o_Page.BtnCommand)
                Assert.Contains("118 = ReportCalendar", o_Page.txtTrace.Text)

                o_Trace.Destroy()
                Assert.DoesNotContain(o_Host.App.TaskPanes.Cast(Of Mindjet.MindManager.Interop.TaskPane), Function(p) p.Caption = "PowerMarkers trace")
            Finally
                PowerMarkersMM9.Utilities.o_Trace = Nothing
            End Try
        End Using
    End Sub

End Class

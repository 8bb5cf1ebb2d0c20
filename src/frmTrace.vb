Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' The page that clsTracePane shows in its task pane. clsTracePane writes the log into txtTrace,
''' selects the current level in CboLevel and enables the command box; this form passes the user's
''' level choice and commands back to the global trace object Utilities.o_Trace.
''' </summary>
Friend Class frmTrace

#Region "Initialising the page"

  ''' <summary>
  ''' Called once by clsTracePane after the form is created, before its Handle goes into the pane.
  ''' </summary>
  Friend Sub p_Load()
    Dim i As Integer

    With Me
      ' The combo items must be in enum order starting from trl_ERROR = 0, because clsTracePane
      ' selects them by CInt(level). trl_Unknown (-1) is not a level the user can choose.
      .CboLevel.Items.Clear()
      For Each i In [Enum].GetValues(GetType(clsTracePane.enumTraceLevel))
        If i >= 0 Then
          .CboLevel.Items.Add(Commons.f_CleanEnumName([Enum].GetName(GetType(clsTracePane.enumTraceLevel), i)))
        End If
      Next

      .BtnCommand.Text = Utilities.f_GetMessage(251)
      Utilities.p_SetToolTip(Me.tipCommand, .TxtCommand, Utilities.f_GetMessage(253))
    End With

    p_AddEventHandlers()
  End Sub

  ''' <summary>
  ''' Builds the context menu of the trace box, whose one item copies the whole trace.
  ''' </summary>
  Private Sub p_AddEventHandlers()
    Dim o_Item As ToolStripItem

    o_Item = Me.mnuTrace.Items.Add(Utilities.f_GetMessage(252))
    AddHandler o_Item.Click, AddressOf p_MenuCopy_Click
  End Sub

#End Region

#Region "Form events"

  Private Sub CboLevel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CboLevel.SelectedIndexChanged
    ' clsTracePane sets SelectedIndex itself; the Level setter ignores an unchanged level, so that
    ' does not come back as a change.
    If Me.CboLevel.SelectedIndex >= 0 AndAlso Utilities.o_Trace IsNot Nothing Then
      Utilities.o_Trace.Level = CType(Me.CboLevel.SelectedIndex, clsTracePane.enumTraceLevel)
    End If
  End Sub

  Private Sub BtnCommand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCommand.Click
    p_RunCommand()
  End Sub

  Private Sub TxtCommand_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtCommand.KeyDown
    ' Enter in the command box runs the command, as the button does.
    If e.KeyCode = Keys.Enter Then
      e.SuppressKeyPress = True
      p_RunCommand()
    End If
  End Sub

  Private Sub p_MenuCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    If Utilities.o_Trace IsNot Nothing Then Utilities.o_Trace.Copy(False)
  End Sub

  ''' <summary>
  ''' Passes the typed command (a number, "Help", or a report name without its prefix) to
  ''' clsTracePane.Report at the current level, so its output passes the level filter. The text
  ''' stays selected, ready to be repeated or overtyped.
  ''' </summary>
  Private Sub p_RunCommand()
    Dim s_Command As String = Me.TxtCommand.Text.Trim

    If s_Command.Length > 0 AndAlso Utilities.o_Trace IsNot Nothing Then
      Utilities.o_Trace.Report(Utilities.o_Trace.Level, clsTracePane.enumTraceReports.trr_Undefined, s_Command)
    End If
    Me.TxtCommand.SelectAll()
  End Sub

#End Region

End Class

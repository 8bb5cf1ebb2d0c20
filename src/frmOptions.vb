' Sets up a localized options dialog in which every caption and choice text comes from a numbered
' message through f_GetMessage. The constructor fills the fiscal-year start list from a freshly
' rebuilt AutoMarkers calendar, then adds the group-removal permission choices. Help passes a
' message-sourced context ID to Ribbon.p_HelpCommand.
Imports PowerMarkersMM9.Utilities
Friend Class frmOptions
    Inherits System.Windows.Forms.Form

    Friend Sub New(ByVal o_PicHelp As Bitmap)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        With Me

            .lblTitle.Text = Utilities.f_GetMessage(370)
            .chkShowSplash.Text = Utilities.f_GetMessage(371)
            .chkWarnBeforeOverwrite.Text = Utilities.f_GetMessage(372)
            .chkCompatibilityWarnings.Text = Utilities.f_GetMessage(373)
            .chkFocusWhenSelecting.Text = Utilities.f_GetMessage(374)
            .chkShowToolTips.Text = Utilities.f_GetMessage(375)
            .lblFYStart.Text = Utilities.f_GetMessage(382)

            .cboFYStart.Items.Clear()
            ' Destroying and then refreshing the calendar makes the loop below read a newly built
            ' o_Calendar rather than one left from earlier.
            AutoMarkers.p_DestroyCalendar()
            AutoMarkers.p_RefreshCalendar()
            Dim i As Integer
            ' The bound is inclusive, so a highest index of 11 adds 12 entries, and combo position
            ' i matches calendar index i.
            For i = 0 To AutoMarkers.o_Calendar.FYearHighestIndex
                .cboFYStart.Items.Add(AutoMarkers.o_Calendar(i))
            Next

            .lblGroupRemovalPermission.Text = Utilities.f_GetMessage(385)
            ' Insertion order fixes the choice positions: messages 386, 387 and 388 take positions
            ' 0, 1 and 2.
            .cboGroupRemovalPermission.Items.Add(Utilities.f_GetMessage(386))
            .cboGroupRemovalPermission.Items.Add(Utilities.f_GetMessage(387))
            .cboGroupRemovalPermission.Items.Add(Utilities.f_GetMessage(388))

        End With

    End Sub

    Private Sub p_Help_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        p_MyHelp()
    End Sub

    Private Sub p_MyHelp()
        ' The help context ID is read from message 399, not fixed in code.
        Dim s_ContextID As String = f_GetMessage(399)
        Ribbon.p_HelpCommand(s_ContextID)
    End Sub

    Private Sub frmOptions_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        Dim i_DefaultToolTipBehavior As Integer = 0
        With Me
        End With

    End Sub

End Class

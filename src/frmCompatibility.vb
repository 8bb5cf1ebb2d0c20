''' <summary>
''' Shows a compatibility message in a dialog with a checkbox tied to the CompatibilityWarnings
''' option, plus Help and Continue buttons. The constructor fills captions from
''' Utilities.f_GetMessage and seeds the checkbox from the option. The caller then sets BodyText,
''' which lays the form out around the text through p_Resize. Continue, the Help button and F1 all
''' close through p_Close, which writes the checkbox back to the option.
''' </summary>
Friend Class frmCompatibility

#Region "Declarations"
#End Region

#Region "Base Form Functions"

    Friend Sub New()
        MyBase.New()

        InitializeComponent()
        With Me
            .Text = Utilities.f_GetMessage(70)
            .lblHeader.Text = Utilities.f_GetMessage(71)
            .chkCompatibilityWarnings.Text = Utilities.f_GetMessage(373)
            Utilities.p_SetToolTip(.tipCompatibilityWarnings, .chkCompatibilityWarnings, Utilities.f_GetMessage(73))
            .chkCompatibilityWarnings.Checked = Utilities.o_Options.CompatibilityWarnings
            .lblBody.Text = ""
            .btnHelp.Text = Utilities.f_GetMessage(12)
            Utilities.p_SetToolTip(.tipHelp, .btnHelp, Utilities.f_GetMessage(13))
            .btnContinue.Text = Utilities.f_GetMessage(22)
        End With

    End Sub

    Private Sub frmCompatibility_KeyDown(ByVal o_Sender As Object, ByVal o_KeyEventArgs As KeyEventArgs) Handles Me.KeyDown

        ' handles help request from the F1 key.

        p_ConsumeF1Key(o_KeyEventArgs)

    End Sub

    Private Sub p_ConsumeF1Key(ByRef o_KeyEventArgs As KeyEventArgs)

        If o_KeyEventArgs.KeyValue = Keys.F1 Then
            p_MyHelp()
            ' Marking the key handled keeps F1 from going on to the form's default key handling.
            o_KeyEventArgs.Handled = True
        End If

    End Sub

    Private Sub p_Help_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click

        ' do help.

        p_MyHelp()

    End Sub

    Private Sub p_MyHelp()

        ' do help.

        Ribbon.p_HelpCommand(Utilities.f_GetMessage(74))
        ' Help also dismisses the dialog, saving the checkbox state just as Continue does.
        p_Close()

    End Sub

    Private Sub p_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnContinue.Click

        ' save value and close.

        p_Close()

    End Sub

    Private Sub p_Close()

        ' save value and close.

        Utilities.o_Options.CompatibilityWarnings = chkCompatibilityWarnings.Checked
        Me.Close()

    End Sub


#End Region

#Region "Form Routines"

    Friend Property BodyText() As String
        Get
            Return lblBody.Text
        End Get
        Set(ByVal Value As String)

            ' set the body text and resize dialog.

            lblBody.Text = Value
            ' Rereads the option so the checkbox matches the current setting each time new text is
            ' shown.
            chkCompatibilityWarnings.Checked = Utilities.o_Options.CompatibilityWarnings
            ' Layout depends on the body text's wrapped height, so it must run after the text is
            ' assigned.
            p_Resize()

        End Set
    End Property

    Private Sub p_Resize()

        ' set the location of the controls.

        Const l_MARGIN As Integer = 10
        Dim l_nTop As Integer = l_MARGIN
        Dim l_nLeft As Integer = l_MARGIN

        With Me
            .picIcon.Left = l_nLeft
            .picIcon.Top = l_nTop
            l_nLeft += .picIcon.Width + l_MARGIN

            .lblHeader.Left = l_nLeft
            ' Centres the header vertically on the icon, e.g. icon height 32 and header height 16
            ' give an offset of 8.
            .lblHeader.Top = l_nTop + CInt((.picIcon.Height - .lblHeader.Height) / 2)
            l_nTop += .picIcon.Height + l_MARGIN

            .lblBody.Top = l_nTop
            .lblBody.Left = l_nLeft
            Dim l_ProposedLabelSize As New System.Drawing.Size
            l_ProposedLabelSize.Width = Me.ClientSize.Width - l_MARGIN - l_nLeft
            ' A zero height with a fixed width asks GetPreferredSize for the height the text needs
            ' at that width.
            l_ProposedLabelSize.Height = 0
            .lblBody.Height = .lblBody.GetPreferredSize(l_ProposedLabelSize).Height
            .lblBody.Width = l_ProposedLabelSize.Width
            ' A double margin separates the body text from the checkbox.
            l_nTop += .lblBody.Height + (l_MARGIN * 2)

            .chkCompatibilityWarnings.Top = l_nTop
            ' The checkbox sits one margin further right than the body text.
            l_nLeft += l_MARGIN
            .chkCompatibilityWarnings.Left = l_nLeft
            l_nTop += .chkCompatibilityWarnings.Height + l_MARGIN

            l_nLeft = .ClientSize.Width

            .btnHelp.Height = 24
            .btnHelp.Width = 85
            .btnHelp.Top = l_nTop
            .btnHelp.Left = l_MARGIN

            l_nLeft = Me.ClientSize.Width
            .btnContinue.Height = 24
            .btnContinue.Width = 85
            .btnContinue.Top = l_nTop
            ' Right-aligns Continue, e.g. client width 400 gives a left edge of 400 - 10 - 85 =
            ' 305.
            .btnContinue.Left = l_nLeft - l_MARGIN - .btnContinue.Width

            ' 34 is the button height of 24 plus one margin of 10.
            l_nTop += 34

            ' Keeps the current width and only sets the height to fit the laid-out controls.
            Me.ClientSize = New System.Drawing.Size(l_nLeft, l_nTop)

        End With

    End Sub

#End Region

End Class

' Builds a localized splash and license dialog, lays out its controls in code, and passes user
' actions on to the shared options and to ribbon commands. Load fills captions and tooltips from
' message numbers, then calls p_Resize. p_Resize stacks the controls top to bottom and sizes the
' panel, the license group box and the form from a running vertical offset. p_Resize runs again
' after a key is entered, so the status label and key row follow the new license state. Purpose
' buttons and Continue store the show-splash choice before closing, unless the options force the
' splash; clicks on the splash content close without storing it.
#Region "Option declarations"

Option Strict On
Option Explicit On

#End Region

Public Class frmSplash

#Region "Form events"

	''' <summary>
	''' The form Load event procedure.
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	Private Sub frmSplash_Load( _
	ByVal sender As System.Object, _
	ByVal e As System.EventArgs _
	) Handles MyBase.Load

		With Me
			' Center the form on its parent.
			.StartPosition = FormStartPosition.CenterParent

			' Get form caption.
			.Text = Utilities.f_GetMessage(350)

			' Get Splash screen text.
			.lblSplashVersion.Text = Utilities.f_GetMessage(352)
			.lblSplashBody.Text = Utilities.f_GetMessage(353)
			.lblSplashCopyright.Text = Utilities.f_GetMessage(354)

			' Get license area captions.
			.grpLicense.Text = Utilities.f_GetMessage(355)

			' Localize captions.
			.btnEnter.Text = Ribbon.f_CropShortcut(Utilities.f_GetMessage(16))
			Utilities.p_SetToolTip(Me.tipEnter, .btnEnter, Utilities.f_GetMessage(17))

			.chkShowSplash.Text = Utilities.f_GetMessage(371)
			Utilities.p_SetToolTip(Me.tipShowSplash, .chkShowSplash, Utilities.f_GetMessage(357))

			.btnHelp.Text = Ribbon.f_CropShortcut(Utilities.f_GetMessage(12))
			Utilities.p_SetToolTip(Me.tipHelp, .btnHelp, Utilities.f_GetMessage(13))

			.btnPurchase.Text = Ribbon.f_CropShortcut(Utilities.f_GetMessage(18))
			Utilities.p_SetToolTip(Me.tipPurchase, .btnPurchase, Utilities.f_GetMessage(19))

			.btnSupport.Text = Ribbon.f_CropShortcut(Utilities.f_GetMessage(24))
			Utilities.p_SetToolTip(Me.tipSupport, .btnSupport, Utilities.f_GetMessage(25))

			.btnContinue.Text = Ribbon.f_CropShortcut(Utilities.f_GetMessage(22))
			Utilities.p_SetToolTip(Me.tipContinue, .btnContinue, Utilities.f_GetMessage(358))

			' Gives Continue the initial focus, so pressing Enter on open activates it.
			.btnContinue.Select()

			' Layout must come after all captions are set, because every position below is derived
			' from the sizes of the controls at that moment.
			p_Resize()
		End With

	End Sub

	''' <summary>
	''' Places every control from a running top offset, where each step adds the previous control's
	''' height plus a 10 pixel gap, then sizes the form to the final offset.
	''' </summary>
	Protected Overridable Sub p_Resize()
		Const m_Margin As Integer = 10

		Dim m_Top As Integer = 0
    Dim m_Left As Integer = 0
    Dim m_PageWidth As Integer
    Dim m_ProperWidth As Integer
    Dim m_ButtonWidth As Integer
    Dim m_Size As Size
    Dim m_3rdWidth As Integer
    Dim mb_EnterVisible As Boolean

    ' The key text box and Enter button are shown for every license status except lks_NonExpiring.
    mb_EnterVisible = Not (Utilities.o_Options.License.LicenseStatus = clsLicense.enumLicenseKeyStatus.lks_NonExpiring)

    With Me

      ' Locate title panel inside the Splash panel.
      m_Top = 10
      m_Left = 20
      .picSplashTitle.Left = m_Left
      .picSplashTitle.Top = m_Top
      m_Top = .picSplashTitle.Top + .picSplashTitle.Height + 10

      ' Locate version info inside the Splash panel.
      .lblSplashVersion.Left = m_Left
      .lblSplashVersion.Top = m_Top
      m_Top = .lblSplashVersion.Top + .lblSplashVersion.Height + 10

      ' Locate body text inside the Splash panel.
      .lblSplashBody.Left = m_Left
      .lblSplashBody.Top = m_Top
      m_Top = .lblSplashBody.Top + .lblSplashBody.Height + 10

      ' Locate copyright caption below the body.
      .lblSplashCopyright.Left = m_Left
      .lblSplashCopyright.Top = m_Top
      m_Top = .lblSplashCopyright.Top + .lblSplashCopyright.Height + 10

      ' Adjust panel size.
      m_PageWidth = .picSplashTitle.Left + .picSplashTitle.Width + 20
      m_PageWidth = Commons.f_HigherOf(m_PageWidth, 400)
      m_Size.Width = m_PageWidth
      m_Size.Height = m_Top
      .panelSplash.ClientSize = m_Size

      ' Position Splash Panel.
      m_PageWidth = .panelSplash.Width
      m_Top = m_Margin
      .panelSplash.Left = m_Margin
      .panelSplash.Top = m_Top
      m_Top = .panelSplash.Top + .panelSplash.Height + 10

      ' Display the license status.
      With Utilities.o_Options.License
        Me.lblLicenseStatus.Text = .LicenseStatusAsString
        Me.lblLicenseStatus.BackColor = .LicenseStatusAsColor
      End With

      ' Position areas inside the group box.
      m_ProperWidth = panelSplash.Width
      ' m_3rdWidth serves as the running vertical offset inside the group box, starting at 20 to
      ' leave room for the caption.
      m_3rdWidth = 20 ' head room for the group box caption; to be used for stretching group box rectangle below
      m_Size.Width = m_ProperWidth - 20
      m_Size.Height = 0
      Me.lblLicenseStatus.Top = m_3rdWidth
      Me.lblLicenseStatus.Left = 10
      ' Passing height 0 with a fixed width asks the label for its wrapped height; for a 400 wide
      ' panel the label is 380 wide and 10 in from the left.
      Me.lblLicenseStatus.Height = lblLicenseStatus.GetPreferredSize(m_Size).Height
      Me.lblLicenseStatus.Width = m_Size.Width
      m_3rdWidth += (lblLicenseStatus.Height + 10)

      Me.txtLicense.Visible = mb_EnterVisible
      Me.btnEnter.Visible = mb_EnterVisible
      If mb_EnterVisible Then
        Me.txtLicense.Text = Utilities.o_Options.License.KeyText
        ' Order matters: assigning Text above raises TextChanged when the text differs, which
        ' enables the button, so it is disabled again here until the user edits the key.
        Me.btnEnter.Enabled = False

        Me.txtLicense.Top = m_3rdWidth
        Me.txtLicense.Height = 24
        Me.txtLicense.Left = 10

        ' With both heights at 24 the offset is 0; the formula keeps the button vertically
        ' centered if the text box height changes.
        Me.btnEnter.Top = txtLicense.Top + CInt((txtLicense.Height - 24) / 2)
        Me.btnEnter.Width = 85
        Me.btnEnter.Height = 24
        ' Right-aligns the button with the status label, and the text box fills the rest; for a
        ' label 380 wide at left 10, the button sits at 305 and the text box is 285 wide.
        Me.btnEnter.Left = lblLicenseStatus.Left + lblLicenseStatus.Width - Me.btnEnter.Width

        Me.txtLicense.Width = Me.btnEnter.Left - Me.txtLicense.Left - 10
        m_3rdWidth += 34  ' 10 + 24
      End If

      Me.grpLicense.ClientSize = New System.Drawing.Size(m_ProperWidth, m_3rdWidth)
      Me.grpLicense.Left = 10
      Me.grpLicense.Top = m_Top
      m_Top = Me.grpLicense.Top + Me.grpLicense.Height + 10

      ' Position remembering check box above the buttons.
      Me.chkShowSplash.Top = m_Top
      Me.chkShowSplash.Checked = Utilities.o_Options.ShowSplash
      ' When the splash is forced, the user cannot change the remembered choice.
      Me.chkShowSplash.Enabled = Not Utilities.o_Options.ForceSplash
      Me.chkShowSplash.Left = 20
      m_Top = Me.chkShowSplash.Top + Me.chkShowSplash.Height + 10

      ' Calculate button width.
      m_ButtonWidth = CInt((m_ProperWidth - 50) / 4)
      ' Locate Help Button and size it.
      Me.btnHelp.Top = m_Top
      Me.btnHelp.Height = 24
      Me.btnHelp.Width = m_ButtonWidth
      Me.btnHelp.Left = Me.chkShowSplash.Left
      ' Locate Purchase Button and size it.
      Me.btnPurchase.Top = m_Top
      Me.btnPurchase.Height = 24
      Me.btnPurchase.Width = m_ButtonWidth
      Me.btnPurchase.Left = Me.btnHelp.Left + Me.btnHelp.Width + 10
      ' Locate Support Button and size it.
      Me.btnSupport.Top = m_Top
      Me.btnSupport.Height = 24
      Me.btnSupport.Width = m_ButtonWidth
      Me.btnSupport.Left = Me.btnPurchase.Left + Me.btnPurchase.Width + 10
      ' Locate Continue button and size it.
      Me.btnContinue.Top = m_Top
      Me.btnContinue.Height = 24
      Me.btnContinue.Width = m_ButtonWidth
      Me.btnContinue.Left = Me.btnSupport.Left + Me.btnSupport.Width + 10
      m_Top = Me.btnContinue.Top + Me.btnContinue.Height + 10
      ' Widens the form by 20 so the panel, which sits at left 10, has a 10 pixel margin on each
      ' side.
      m_PageWidth += 20
      Me.ClientSize = New System.Drawing.Size(m_PageWidth, m_Top)
    End With
  End Sub

  ''' <summary>
  ''' Clicking anywhere on the splash content closes the form without storing the checkbox state.
  ''' </summary>
  Private Sub panelSplash_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles panelSplash.Click
		p_Close()
	End Sub

  Private Sub picSplashTitle_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picSplashTitle.Click
    p_Close()
  End Sub

	Private Sub lblSplashTitle_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		p_Close()
	End Sub

	Private Sub lblSplashVersion_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblSplashVersion.Click
		p_Close()
	End Sub

  Private Sub lblSplashBody_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblSplashBody.Click
    p_Close()
  End Sub

  Private Sub lblSplashCopyright_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblSplashCopyright.Click
    p_Close()
  End Sub

  ''' <summary>
  ''' Any edit to the key enables Enter, including the programmatic assignment in p_Resize.
  ''' </summary>
  Private Sub p_txtLicense_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLicense.TextChanged
    Me.btnEnter.Enabled = True
  End Sub

  ''' <summary>
  ''' Evaluates the license key entered in the license text box.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  Private Sub btnEnter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEnter.Click
    ' Evaluate new key.
    Utilities.o_Options.License.KeyText = txtLicense.Text
    ' Refresh the version caption.
    Me.lblSplashVersion.Text = Utilities.f_GetMessage(352)
    ' Reposition the controls and refresh the license display.
    p_Resize()
  End Sub

  Private Sub p_Purchase_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPurchase.Click
    Ribbon.p_PurchaseCommand()
    ' The ribbon command runs first, then the checkbox choice is stored and the form closes.
    p_SaveAndClose()
  End Sub

  Private Sub btnSupport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSupport.Click
    Ribbon.p_SupportCommand()
    p_SaveAndClose()
  End Sub

  Private Sub frmSplash_KeyDown(ByVal o_Sender As Object, ByVal o_KeyEventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
    p_ConsumeF1Key(o_KeyEventArgs)
  End Sub

  ''' <summary>
  ''' Setting Handled stops further processing of F1 after help has been shown.
  ''' </summary>
  Private Sub p_ConsumeF1Key(ByRef o_KeyEventArgs As System.Windows.Forms.KeyEventArgs)
    If o_KeyEventArgs.KeyValue = System.Windows.Forms.Keys.F1 Then
      ' Display help.
      p_MyHelp()
      ' Mark the key handled.
      o_KeyEventArgs.Handled = True
    End If
  End Sub

  Private Sub p_Help_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click
    p_MyHelp()
  End Sub

  Private Sub p_MyHelp()
    ' The help call receives message 357, the same text used for the checkbox tooltip.
    Ribbon.p_HelpCommand(Utilities.f_GetMessage(357))
  End Sub

  Private Sub p_Continue_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnContinue.Click
    p_SaveAndClose()
  End Sub

  Private Sub p_SaveAndClose()
    ' While ForceSplash is set, the stored ShowSplash value is left unchanged whatever the
    ' checkbox shows.
    If Not Utilities.o_Options.ForceSplash Then Utilities.o_Options.ShowSplash = Me.chkShowSplash.Checked
    p_Close()
  End Sub

  Private Sub p_Close()
    Me.Close()
  End Sub

#End Region

End Class

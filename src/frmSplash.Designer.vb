<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSplash
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        Try
            If Disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(Disposing)
        End Try
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSplash))
        Me.btnContinue = New System.Windows.Forms.Button
        Me.chkShowSplash = New System.Windows.Forms.CheckBox
        Me.btnPurchase = New System.Windows.Forms.Button
        Me.btnHelp = New System.Windows.Forms.Button
        Me.panelSplash = New System.Windows.Forms.Panel
        Me.lblSplashCopyright = New System.Windows.Forms.Label
        Me.lblSplashVersion = New System.Windows.Forms.Label
        Me.lblSplashBody = New System.Windows.Forms.Label
        Me.picSplashTitle = New System.Windows.Forms.PictureBox
        Me.tipHelp = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipPurchase = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipContinue = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipShowSplash = New System.Windows.Forms.ToolTip(Me.components)
        Me.grpLicense = New System.Windows.Forms.GroupBox
        Me.lblLicenseStatus = New System.Windows.Forms.Label
        Me.txtLicense = New System.Windows.Forms.TextBox
        Me.btnEnter = New System.Windows.Forms.Button
        Me.tipEnter = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnSupport = New System.Windows.Forms.Button
        Me.tipSupport = New System.Windows.Forms.ToolTip(Me.components)
        Me.panelSplash.SuspendLayout()
        CType(Me.picSplashTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpLicense.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnContinue
        '
        Me.btnContinue.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnContinue.Location = New System.Drawing.Point(294, 310)
        Me.btnContinue.Name = "btnContinue"
        Me.btnContinue.Size = New System.Drawing.Size(88, 24)
        Me.btnContinue.TabIndex = 4
        Me.btnContinue.Text = "Continue"
        Me.btnContinue.UseVisualStyleBackColor = True
        '
        'chkShowSplash
        '
        Me.chkShowSplash.AutoSize = True
        Me.chkShowSplash.Location = New System.Drawing.Point(12, 287)
        Me.chkShowSplash.Name = "chkShowSplash"
        Me.chkShowSplash.Size = New System.Drawing.Size(136, 17)
        Me.chkShowSplash.TabIndex = 1
        Me.chkShowSplash.Text = "Show splash on startup"
        Me.chkShowSplash.UseVisualStyleBackColor = True
        '
        'btnPurchase
        '
        Me.btnPurchase.Location = New System.Drawing.Point(106, 310)
        Me.btnPurchase.Name = "btnPurchase"
        Me.btnPurchase.Size = New System.Drawing.Size(88, 24)
        Me.btnPurchase.TabIndex = 3
        Me.btnPurchase.Text = "Purchase"
        Me.btnPurchase.UseVisualStyleBackColor = True
        '
        'btnHelp
        '
        Me.btnHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnHelp.Location = New System.Drawing.Point(12, 310)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(88, 24)
        Me.btnHelp.TabIndex = 2
        Me.btnHelp.Text = "Help"
        Me.btnHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'panelSplash
        '
        Me.panelSplash.BackColor = System.Drawing.Color.White
        Me.panelSplash.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelSplash.Controls.Add(Me.lblSplashCopyright)
        Me.panelSplash.Controls.Add(Me.lblSplashVersion)
        Me.panelSplash.Controls.Add(Me.lblSplashBody)
        Me.panelSplash.Controls.Add(Me.picSplashTitle)
        Me.panelSplash.Location = New System.Drawing.Point(12, 12)
        Me.panelSplash.Name = "panelSplash"
        Me.panelSplash.Size = New System.Drawing.Size(383, 190)
        Me.panelSplash.TabIndex = 9
        '
        'lblSplashCopyright
        '
        Me.lblSplashCopyright.AutoSize = True
        Me.lblSplashCopyright.ForeColor = System.Drawing.Color.Gray
        Me.lblSplashCopyright.Location = New System.Drawing.Point(4, 139)
        Me.lblSplashCopyright.Name = "lblSplashCopyright"
        Me.lblSplashCopyright.Size = New System.Drawing.Size(51, 13)
        Me.lblSplashCopyright.TabIndex = 4
        Me.lblSplashCopyright.Text = "Copyright"
        '
        'lblSplashVersion
        '
        Me.lblSplashVersion.AutoSize = True
        Me.lblSplashVersion.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSplashVersion.Location = New System.Drawing.Point(1, 100)
        Me.lblSplashVersion.Name = "lblSplashVersion"
        Me.lblSplashVersion.Size = New System.Drawing.Size(56, 16)
        Me.lblSplashVersion.TabIndex = 3
        Me.lblSplashVersion.Text = "Version"
        Me.lblSplashVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSplashBody
        '
        Me.lblSplashBody.AutoSize = True
        Me.lblSplashBody.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSplashBody.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(117, Byte), Integer), CType(CType(154, Byte), Integer))
        Me.lblSplashBody.Location = New System.Drawing.Point(3, 117)
        Me.lblSplashBody.Name = "lblSplashBody"
        Me.lblSplashBody.Size = New System.Drawing.Size(50, 19)
        Me.lblSplashBody.TabIndex = 2
        Me.lblSplashBody.Text = "Body"
        Me.lblSplashBody.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'picSplashTitle
        '
        Me.picSplashTitle.Image = CType(resources.GetObject("picSplashTitle.Image"), System.Drawing.Image)
        Me.picSplashTitle.Location = New System.Drawing.Point(3, 3)
        Me.picSplashTitle.Name = "picSplashTitle"
        Me.picSplashTitle.Size = New System.Drawing.Size(306, 70)
        Me.picSplashTitle.TabIndex = 0
        Me.picSplashTitle.TabStop = False
        '
        'grpLicense
        '
        Me.grpLicense.Controls.Add(Me.lblLicenseStatus)
        Me.grpLicense.Controls.Add(Me.txtLicense)
        Me.grpLicense.Controls.Add(Me.btnEnter)
        Me.grpLicense.Location = New System.Drawing.Point(11, 208)
        Me.grpLicense.Name = "grpLicense"
        Me.grpLicense.Size = New System.Drawing.Size(384, 73)
        Me.grpLicense.TabIndex = 10
        Me.grpLicense.TabStop = False
        Me.grpLicense.Text = "License"
        '
        'lblLicenseStatus
        '
        Me.lblLicenseStatus.BackColor = System.Drawing.Color.White
        Me.lblLicenseStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblLicenseStatus.Location = New System.Drawing.Point(23, 16)
        Me.lblLicenseStatus.Name = "lblLicenseStatus"
        Me.lblLicenseStatus.Padding = New System.Windows.Forms.Padding(5, 3, 5, 3)
        Me.lblLicenseStatus.Size = New System.Drawing.Size(347, 19)
        Me.lblLicenseStatus.TabIndex = 3
        Me.lblLicenseStatus.Text = "License status"
        Me.lblLicenseStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtLicense
        '
        Me.txtLicense.Location = New System.Drawing.Point(23, 38)
        Me.txtLicense.Name = "txtLicense"
        Me.txtLicense.Size = New System.Drawing.Size(250, 20)
        Me.txtLicense.TabIndex = 1
        '
        'btnEnter
        '
        Me.btnEnter.Location = New System.Drawing.Point(282, 38)
        Me.btnEnter.Name = "btnEnter"
        Me.btnEnter.Size = New System.Drawing.Size(88, 24)
        Me.btnEnter.TabIndex = 2
        Me.btnEnter.Text = "Enter"
        Me.btnEnter.UseVisualStyleBackColor = True
        '
        'btnSupport
        '
        Me.btnSupport.Location = New System.Drawing.Point(200, 310)
        Me.btnSupport.Name = "btnSupport"
        Me.btnSupport.Size = New System.Drawing.Size(88, 24)
        Me.btnSupport.TabIndex = 11
        Me.btnSupport.Text = "Support"
        Me.btnSupport.UseVisualStyleBackColor = True
        '
        'frmSplash
        '
        Me.AcceptButton = Me.btnContinue
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(408, 344)
        Me.Controls.Add(Me.btnSupport)
        Me.Controls.Add(Me.grpLicense)
        Me.Controls.Add(Me.panelSplash)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnPurchase)
        Me.Controls.Add(Me.chkShowSplash)
        Me.Controls.Add(Me.btnContinue)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSplash"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Caption"
        Me.panelSplash.ResumeLayout(False)
        Me.panelSplash.PerformLayout()
        CType(Me.picSplashTitle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpLicense.ResumeLayout(False)
        Me.grpLicense.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region

	Friend WithEvents btnContinue As System.Windows.Forms.Button
	Friend WithEvents chkShowSplash As System.Windows.Forms.CheckBox
	Friend WithEvents btnPurchase As System.Windows.Forms.Button
	Friend WithEvents btnHelp As System.Windows.Forms.Button
	Friend WithEvents panelSplash As System.Windows.Forms.Panel
	Friend WithEvents picSplashTitle As System.Windows.Forms.PictureBox
	Friend WithEvents lblSplashBody As System.Windows.Forms.Label
	Friend WithEvents lblSplashVersion As System.Windows.Forms.Label
	Friend WithEvents lblSplashCopyright As System.Windows.Forms.Label
	Friend WithEvents tipHelp As System.Windows.Forms.ToolTip
	Friend WithEvents tipPurchase As System.Windows.Forms.ToolTip
	Friend WithEvents tipContinue As System.Windows.Forms.ToolTip
	Friend WithEvents tipShowSplash As System.Windows.Forms.ToolTip
	Friend WithEvents grpLicense As System.Windows.Forms.GroupBox
	Friend WithEvents lblLicenseStatus As System.Windows.Forms.Label
	Friend WithEvents txtLicense As System.Windows.Forms.TextBox
	Friend WithEvents btnEnter As System.Windows.Forms.Button
	Friend WithEvents tipEnter As System.Windows.Forms.ToolTip
	Friend WithEvents btnSupport As System.Windows.Forms.Button
	Friend WithEvents tipSupport As System.Windows.Forms.ToolTip
End Class

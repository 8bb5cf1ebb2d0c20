<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCompatibility
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCompatibility))
        Me.btnHelp = New System.Windows.Forms.Button
        Me.btnContinue = New System.Windows.Forms.Button
        Me.lblHeader = New System.Windows.Forms.Label
        Me.lblBody = New System.Windows.Forms.Label
        Me.chkCompatibilityWarnings = New System.Windows.Forms.CheckBox
        Me.tipHelp = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipCompatibilityWarnings = New System.Windows.Forms.ToolTip(Me.components)
        Me.picIcon = New System.Windows.Forms.PictureBox
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnHelp
        '
        Me.btnHelp.Location = New System.Drawing.Point(17, 94)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(88, 25)
        Me.btnHelp.TabIndex = 0
        Me.btnHelp.Text = "Help"
        Me.btnHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'btnContinue
        '
        Me.btnContinue.Location = New System.Drawing.Point(315, 95)
        Me.btnContinue.Name = "btnContinue"
        Me.btnContinue.Size = New System.Drawing.Size(86, 24)
        Me.btnContinue.TabIndex = 1
        Me.btnContinue.Text = "Continue"
        Me.btnContinue.UseVisualStyleBackColor = True
        '
        'lblHeader
        '
        Me.lblHeader.AutoSize = True
        Me.lblHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeader.Location = New System.Drawing.Point(59, 9)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(68, 20)
        Me.lblHeader.TabIndex = 2
        Me.lblHeader.Text = "Header"
        '
        'lblBody
        '
        Me.lblBody.Location = New System.Drawing.Point(60, 31)
        Me.lblBody.Name = "lblBody"
        Me.lblBody.Size = New System.Drawing.Size(249, 37)
        Me.lblBody.TabIndex = 3
        Me.lblBody.Text = "T_CompatibilityBody"
        '
        'chkCompatibilityWarnings
        '
        Me.chkCompatibilityWarnings.AutoSize = True
        Me.chkCompatibilityWarnings.Location = New System.Drawing.Point(63, 71)
        Me.chkCompatibilityWarnings.Name = "chkCompatibilityWarnings"
        Me.chkCompatibilityWarnings.Size = New System.Drawing.Size(98, 17)
        Me.chkCompatibilityWarnings.TabIndex = 4
        Me.chkCompatibilityWarnings.Text = "Show warnings"
        Me.chkCompatibilityWarnings.UseVisualStyleBackColor = True
        '
        'picIcon
        '
        Me.picIcon.Image = My.Resources.Resources.exclamation_32
        Me.picIcon.Location = New System.Drawing.Point(12, 12)
        Me.picIcon.Name = "picIcon"
        Me.picIcon.Size = New System.Drawing.Size(32, 32)
        Me.picIcon.TabIndex = 8
        Me.picIcon.TabStop = False
        '
        'frmCompatibility
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(413, 127)
        Me.Controls.Add(Me.picIcon)
        Me.Controls.Add(Me.chkCompatibilityWarnings)
        Me.Controls.Add(Me.lblBody)
        Me.Controls.Add(Me.lblHeader)
        Me.Controls.Add(Me.btnContinue)
        Me.Controls.Add(Me.btnHelp)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCompatibility"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Caption"
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents btnContinue As System.Windows.Forms.Button
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents lblBody As System.Windows.Forms.Label
    Friend WithEvents chkCompatibilityWarnings As System.Windows.Forms.CheckBox
    Friend WithEvents tipHelp As System.Windows.Forms.ToolTip
    Friend WithEvents tipCompatibilityWarnings As System.Windows.Forms.ToolTip
    Friend WithEvents picIcon As System.Windows.Forms.PictureBox
End Class

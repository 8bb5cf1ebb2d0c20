<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions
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
        Me.chkShowSplash = New System.Windows.Forms.CheckBox()
        Me.chkWarnBeforeOverwrite = New System.Windows.Forms.CheckBox()
        Me.cboFYStart = New System.Windows.Forms.ComboBox()
        Me.chkRibbonShortcuts = New System.Windows.Forms.CheckBox()
        Me.chkCompatibilityWarnings = New System.Windows.Forms.CheckBox()
        Me.chkShowToolTips = New System.Windows.Forms.CheckBox()
        Me.chkFocusWhenSelecting = New System.Windows.Forms.CheckBox()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblFYStart = New System.Windows.Forms.Label()
        Me.lblGroupRemovalPermission = New System.Windows.Forms.Label()
        Me.cboGroupRemovalPermission = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'chkShowSplash
        '
        Me.chkShowSplash.AutoSize = True
        Me.chkShowSplash.BackColor = System.Drawing.Color.Transparent
        Me.chkShowSplash.Location = New System.Drawing.Point(11, 27)
        Me.chkShowSplash.Name = "chkShowSplash"
        Me.chkShowSplash.Size = New System.Drawing.Size(136, 17)
        Me.chkShowSplash.TabIndex = 1
        Me.chkShowSplash.Text = "Show splash on startup"
        Me.chkShowSplash.UseVisualStyleBackColor = False
        '
        'chkWarnBeforeOverwrite
        '
        Me.chkWarnBeforeOverwrite.AutoSize = True
        Me.chkWarnBeforeOverwrite.BackColor = System.Drawing.Color.Transparent
        Me.chkWarnBeforeOverwrite.Location = New System.Drawing.Point(11, 50)
        Me.chkWarnBeforeOverwrite.Name = "chkWarnBeforeOverwrite"
        Me.chkWarnBeforeOverwrite.Size = New System.Drawing.Size(134, 17)
        Me.chkWarnBeforeOverwrite.TabIndex = 2
        Me.chkWarnBeforeOverwrite.Text = "Warn Before Overwrite"
        Me.chkWarnBeforeOverwrite.UseVisualStyleBackColor = False
        '
        'cboFYStart
        '
        Me.cboFYStart.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFYStart.FormattingEnabled = True
        Me.cboFYStart.Location = New System.Drawing.Point(24, 193)
        Me.cboFYStart.Name = "cboFYStart"
        Me.cboFYStart.Size = New System.Drawing.Size(296, 21)
        Me.cboFYStart.TabIndex = 0
        '
        'chkRibbonShortcuts
        '
        Me.chkRibbonShortcuts.AutoSize = True
        Me.chkRibbonShortcuts.BackColor = System.Drawing.Color.Transparent
        Me.chkRibbonShortcuts.Location = New System.Drawing.Point(11, 142)
        Me.chkRibbonShortcuts.Name = "chkRibbonShortcuts"
        Me.chkRibbonShortcuts.Size = New System.Drawing.Size(71, 17)
        Me.chkRibbonShortcuts.TabIndex = 5
        Me.chkRibbonShortcuts.Text = "Shortcuts"
        Me.chkRibbonShortcuts.UseVisualStyleBackColor = False
        '
        'chkCompatibilityWarnings
        '
        Me.chkCompatibilityWarnings.AutoSize = True
        Me.chkCompatibilityWarnings.BackColor = System.Drawing.Color.Transparent
        Me.chkCompatibilityWarnings.Location = New System.Drawing.Point(11, 73)
        Me.chkCompatibilityWarnings.Name = "chkCompatibilityWarnings"
        Me.chkCompatibilityWarnings.Size = New System.Drawing.Size(132, 17)
        Me.chkCompatibilityWarnings.TabIndex = 6
        Me.chkCompatibilityWarnings.Text = "Compatibility Warnings"
        Me.chkCompatibilityWarnings.UseVisualStyleBackColor = False
        '
        'chkShowToolTips
        '
        Me.chkShowToolTips.AutoSize = True
        Me.chkShowToolTips.BackColor = System.Drawing.Color.Transparent
        Me.chkShowToolTips.Location = New System.Drawing.Point(11, 119)
        Me.chkShowToolTips.Name = "chkShowToolTips"
        Me.chkShowToolTips.Size = New System.Drawing.Size(97, 17)
        Me.chkShowToolTips.TabIndex = 5
        Me.chkShowToolTips.Text = "Show ToolTips"
        Me.chkShowToolTips.UseVisualStyleBackColor = False
        '
        'chkFocusWhenSelecting
        '
        Me.chkFocusWhenSelecting.AutoSize = True
        Me.chkFocusWhenSelecting.BackColor = System.Drawing.Color.Transparent
        Me.chkFocusWhenSelecting.Location = New System.Drawing.Point(11, 96)
        Me.chkFocusWhenSelecting.Name = "chkFocusWhenSelecting"
        Me.chkFocusWhenSelecting.Size = New System.Drawing.Size(134, 17)
        Me.chkFocusWhenSelecting.TabIndex = 4
        Me.chkFocusWhenSelecting.Text = "Focus When Selecting"
        Me.chkFocusWhenSelecting.UseVisualStyleBackColor = False
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle.Location = New System.Drawing.Point(2, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(78, 13)
        Me.lblTitle.TabIndex = 15
        Me.lblTitle.Text = "Power Markers"
        '
        'lblFYStart
        '
        Me.lblFYStart.AutoSize = True
        Me.lblFYStart.BackColor = System.Drawing.Color.Transparent
        Me.lblFYStart.Location = New System.Drawing.Point(8, 174)
        Me.lblFYStart.Name = "lblFYStart"
        Me.lblFYStart.Size = New System.Drawing.Size(45, 13)
        Me.lblFYStart.TabIndex = 16
        Me.lblFYStart.Text = "FY Start"
        '
        'lblGroupRemovalPermission
        '
        Me.lblGroupRemovalPermission.AutoSize = True
        Me.lblGroupRemovalPermission.BackColor = System.Drawing.Color.Transparent
        Me.lblGroupRemovalPermission.Location = New System.Drawing.Point(8, 229)
        Me.lblGroupRemovalPermission.Name = "lblGroupRemovalPermission"
        Me.lblGroupRemovalPermission.Size = New System.Drawing.Size(134, 13)
        Me.lblGroupRemovalPermission.TabIndex = 17
        Me.lblGroupRemovalPermission.Text = "Group Removal Permission"
        '
        'cboGroupRemovalPermission
        '
        Me.cboGroupRemovalPermission.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGroupRemovalPermission.FormattingEnabled = True
        Me.cboGroupRemovalPermission.Location = New System.Drawing.Point(24, 248)
        Me.cboGroupRemovalPermission.Name = "cboGroupRemovalPermission"
        Me.cboGroupRemovalPermission.Size = New System.Drawing.Size(296, 21)
        Me.cboGroupRemovalPermission.TabIndex = 18
        '
        'frmOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(387, 324)
        Me.Controls.Add(Me.cboGroupRemovalPermission)
        Me.Controls.Add(Me.lblGroupRemovalPermission)
        Me.Controls.Add(Me.lblFYStart)
        Me.Controls.Add(Me.cboFYStart)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.chkCompatibilityWarnings)
        Me.Controls.Add(Me.chkShowSplash)
        Me.Controls.Add(Me.chkRibbonShortcuts)
        Me.Controls.Add(Me.chkWarnBeforeOverwrite)
        Me.Controls.Add(Me.chkFocusWhenSelecting)
        Me.Controls.Add(Me.chkShowToolTips)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmOptions"
        Me.ShowInTaskbar = False
        Me.Text = "frmOptions"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkShowSplash As System.Windows.Forms.CheckBox
    Friend WithEvents chkWarnBeforeOverwrite As System.Windows.Forms.CheckBox
    Friend WithEvents chkFocusWhenSelecting As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowToolTips As System.Windows.Forms.CheckBox
    Friend WithEvents chkCompatibilityWarnings As System.Windows.Forms.CheckBox
    Friend WithEvents cboFYStart As System.Windows.Forms.ComboBox
    Friend WithEvents chkRibbonShortcuts As System.Windows.Forms.CheckBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblFYStart As System.Windows.Forms.Label
    Friend WithEvents lblGroupRemovalPermission As System.Windows.Forms.Label
    Friend WithEvents cboGroupRemovalPermission As System.Windows.Forms.ComboBox
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmTrace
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
        Me.components = New System.ComponentModel.Container()
        Me.CboLevel = New System.Windows.Forms.ComboBox()
        Me.TxtCommand = New System.Windows.Forms.TextBox()
        Me.BtnCommand = New System.Windows.Forms.Button()
        Me.txtTrace = New System.Windows.Forms.TextBox()
        Me.mnuTrace = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tipCommand = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'CboLevel
        '
        Me.CboLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboLevel.FormattingEnabled = True
        Me.CboLevel.Location = New System.Drawing.Point(3, 4)
        Me.CboLevel.Name = "CboLevel"
        Me.CboLevel.Size = New System.Drawing.Size(70, 21)
        Me.CboLevel.TabIndex = 0
        '
        'TxtCommand
        '
        Me.TxtCommand.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtCommand.Location = New System.Drawing.Point(79, 4)
        Me.TxtCommand.Name = "TxtCommand"
        Me.TxtCommand.Size = New System.Drawing.Size(125, 20)
        Me.TxtCommand.TabIndex = 1
        '
        'BtnCommand
        '
        Me.BtnCommand.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnCommand.Location = New System.Drawing.Point(210, 3)
        Me.BtnCommand.Name = "BtnCommand"
        Me.BtnCommand.Size = New System.Drawing.Size(50, 23)
        Me.BtnCommand.TabIndex = 2
        Me.BtnCommand.Text = "Run"
        Me.BtnCommand.UseVisualStyleBackColor = True
        '
        'txtTrace
        '
        Me.txtTrace.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTrace.BackColor = System.Drawing.Color.White
        Me.txtTrace.ContextMenuStrip = Me.mnuTrace
        Me.txtTrace.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTrace.Location = New System.Drawing.Point(3, 31)
        Me.txtTrace.Multiline = True
        Me.txtTrace.Name = "txtTrace"
        Me.txtTrace.ReadOnly = True
        Me.txtTrace.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtTrace.Size = New System.Drawing.Size(257, 366)
        Me.txtTrace.TabIndex = 3
        Me.txtTrace.WordWrap = False
        '
        'mnuTrace
        '
        Me.mnuTrace.Name = "mnuTrace"
        Me.mnuTrace.Size = New System.Drawing.Size(61, 4)
        '
        'frmTrace
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(263, 400)
        Me.Controls.Add(Me.txtTrace)
        Me.Controls.Add(Me.BtnCommand)
        Me.Controls.Add(Me.TxtCommand)
        Me.Controls.Add(Me.CboLevel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTrace"
        Me.ShowInTaskbar = False
        Me.Text = "frmTrace"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents CboLevel As System.Windows.Forms.ComboBox
    Friend WithEvents TxtCommand As System.Windows.Forms.TextBox
    Friend WithEvents BtnCommand As System.Windows.Forms.Button
    Friend WithEvents txtTrace As System.Windows.Forms.TextBox
    Friend WithEvents mnuTrace As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tipCommand As System.Windows.Forms.ToolTip
End Class

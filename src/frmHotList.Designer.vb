<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmHotList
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
        Me.chkTreeViewEditing = New System.Windows.Forms.CheckBox()
        Me.tipActive = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipUpdate = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipAuto = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipConfigure = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipAbout = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipHelp = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblLine = New System.Windows.Forms.Label()
        Me.btnEnable = New System.Windows.Forms.Button()
        Me.btnUpdate = New System.Windows.Forms.Button()
        Me.btnAuto = New System.Windows.Forms.Button()
        Me.btnConfigure = New System.Windows.Forms.Button()
        Me.btnAbout = New System.Windows.Forms.Button()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.lnkCopyTree = New System.Windows.Forms.LinkLabel()
        Me.picCopyTree = New System.Windows.Forms.PictureBox()
        Me.linkShowHotListButtons = New System.Windows.Forms.LinkLabel()
        Me.tipCopy = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipChkActive = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkHideCompletedTasks = New System.Windows.Forms.CheckBox()
        Me.tipShowAllTasks = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.picCopyTree, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chkTreeViewEditing
        '
        Me.chkTreeViewEditing.AutoSize = True
        Me.chkTreeViewEditing.Location = New System.Drawing.Point(11, 175)
        Me.chkTreeViewEditing.Name = "chkTreeViewEditing"
        Me.chkTreeViewEditing.Size = New System.Drawing.Size(118, 17)
        Me.chkTreeViewEditing.TabIndex = 8
        Me.chkTreeViewEditing.Text = "Edit Power Markers"
        Me.chkTreeViewEditing.UseVisualStyleBackColor = True
        '
        'lblLine
        '
        Me.lblLine.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblLine.Location = New System.Drawing.Point(12, 138)
        Me.lblLine.Name = "lblLine"
        Me.lblLine.Size = New System.Drawing.Size(227, 1)
        Me.lblLine.TabIndex = 21
        '
        'btnEnable
        '
        Me.btnEnable.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnEnable.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEnable.Location = New System.Drawing.Point(12, 35)
        Me.btnEnable.Name = "btnEnable"
        Me.btnEnable.Size = New System.Drawing.Size(95, 25)
        Me.btnEnable.TabIndex = 3
        Me.btnEnable.Text = "Enable"
        Me.btnEnable.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnEnable.UseVisualStyleBackColor = False
        '
        'btnUpdate
        '
        Me.btnUpdate.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnUpdate.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnUpdate.Location = New System.Drawing.Point(113, 66)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(95, 25)
        Me.btnUpdate.TabIndex = 4
        Me.btnUpdate.Text = "Update"
        Me.btnUpdate.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnUpdate.UseVisualStyleBackColor = False
        '
        'btnAuto
        '
        Me.btnAuto.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnAuto.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAuto.Location = New System.Drawing.Point(113, 35)
        Me.btnAuto.Name = "btnAuto"
        Me.btnAuto.Size = New System.Drawing.Size(95, 25)
        Me.btnAuto.TabIndex = 5
        Me.btnAuto.Text = "Auto"
        Me.btnAuto.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAuto.UseVisualStyleBackColor = False
        '
        'btnConfigure
        '
        Me.btnConfigure.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnConfigure.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnConfigure.Location = New System.Drawing.Point(11, 66)
        Me.btnConfigure.Name = "btnConfigure"
        Me.btnConfigure.Size = New System.Drawing.Size(95, 25)
        Me.btnConfigure.TabIndex = 2
        Me.btnConfigure.Text = "Configure"
        Me.btnConfigure.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnConfigure.UseVisualStyleBackColor = False
        '
        'btnAbout
        '
        Me.btnAbout.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnAbout.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAbout.Location = New System.Drawing.Point(12, 97)
        Me.btnAbout.Name = "btnAbout"
        Me.btnAbout.Size = New System.Drawing.Size(95, 25)
        Me.btnAbout.TabIndex = 6
        Me.btnAbout.Text = "About"
        Me.btnAbout.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAbout.UseVisualStyleBackColor = False
        '
        'btnHelp
        '
        Me.btnHelp.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnHelp.Location = New System.Drawing.Point(113, 97)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(95, 25)
        Me.btnHelp.TabIndex = 7
        Me.btnHelp.Text = "Help"
        Me.btnHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnHelp.UseVisualStyleBackColor = False
        '
        'lnkCopyTree
        '
        Me.lnkCopyTree.AutoSize = True
        Me.lnkCopyTree.LinkColor = System.Drawing.SystemColors.HotTrack
        Me.lnkCopyTree.Location = New System.Drawing.Point(32, 219)
        Me.lnkCopyTree.Name = "lnkCopyTree"
        Me.lnkCopyTree.Size = New System.Drawing.Size(89, 13)
        Me.lnkCopyTree.TabIndex = 9
        Me.lnkCopyTree.TabStop = True
        Me.lnkCopyTree.Text = "Copy to clipboard"
        '
        'picCopyTree
        '
        Me.picCopyTree.Image = My.Resources.Resources._16_copy
        Me.picCopyTree.InitialImage = My.Resources.Resources._16_copy
        Me.picCopyTree.Location = New System.Drawing.Point(11, 222)
        Me.picCopyTree.Name = "picCopyTree"
        Me.picCopyTree.Size = New System.Drawing.Size(16, 16)
        Me.picCopyTree.TabIndex = 29
        Me.picCopyTree.TabStop = False
        '
        'linkShowHotListButtons
        '
        Me.linkShowHotListButtons.AutoSize = True
        Me.linkShowHotListButtons.LinkColor = System.Drawing.SystemColors.HotTrack
        Me.linkShowHotListButtons.Location = New System.Drawing.Point(9, 9)
        Me.linkShowHotListButtons.Name = "linkShowHotListButtons"
        Me.linkShowHotListButtons.Size = New System.Drawing.Size(97, 13)
        Me.linkShowHotListButtons.TabIndex = 1
        Me.linkShowHotListButtons.TabStop = True
        Me.linkShowHotListButtons.Text = "Show/hide buttons"
        '
        'chkHideCompletedTasks
        '
        Me.chkHideCompletedTasks.AutoSize = True
        Me.chkHideCompletedTasks.Location = New System.Drawing.Point(11, 199)
        Me.chkHideCompletedTasks.Name = "chkHideCompletedTasks"
        Me.chkHideCompletedTasks.Size = New System.Drawing.Size(128, 17)
        Me.chkHideCompletedTasks.TabIndex = 30
        Me.chkHideCompletedTasks.Text = "Hide completed tasks"
        Me.chkHideCompletedTasks.UseVisualStyleBackColor = True
        '
        'frmHotList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(263, 240)
        Me.Controls.Add(Me.chkHideCompletedTasks)
        Me.Controls.Add(Me.linkShowHotListButtons)
        Me.Controls.Add(Me.picCopyTree)
        Me.Controls.Add(Me.lnkCopyTree)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnAbout)
        Me.Controls.Add(Me.btnConfigure)
        Me.Controls.Add(Me.btnAuto)
        Me.Controls.Add(Me.btnUpdate)
        Me.Controls.Add(Me.btnEnable)
        Me.Controls.Add(Me.lblLine)
        Me.Controls.Add(Me.chkTreeViewEditing)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmHotList"
        Me.ShowInTaskbar = False
        Me.Text = "frmHotList"
        CType(Me.picCopyTree, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents chkTreeViewEditing As System.Windows.Forms.CheckBox
    Friend WithEvents tipActive As System.Windows.Forms.ToolTip
    Friend WithEvents tipUpdate As System.Windows.Forms.ToolTip
    Friend WithEvents tipAuto As System.Windows.Forms.ToolTip
    Friend WithEvents tipConfigure As System.Windows.Forms.ToolTip
    Friend WithEvents tipAbout As System.Windows.Forms.ToolTip
    Friend WithEvents tipHelp As System.Windows.Forms.ToolTip
    Friend WithEvents lblLine As System.Windows.Forms.Label
    Friend WithEvents btnEnable As System.Windows.Forms.Button
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents btnAuto As System.Windows.Forms.Button
    Friend WithEvents btnConfigure As System.Windows.Forms.Button
    Friend WithEvents btnAbout As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents lnkCopyTree As System.Windows.Forms.LinkLabel
    Friend WithEvents picCopyTree As System.Windows.Forms.PictureBox
    Friend WithEvents linkShowHotListButtons As System.Windows.Forms.LinkLabel
    Friend WithEvents tipCopy As System.Windows.Forms.ToolTip
    Friend WithEvents tipChkActive As System.Windows.Forms.ToolTip
    Friend WithEvents chkHideCompletedTasks As System.Windows.Forms.CheckBox
    Friend WithEvents tipShowAllTasks As System.Windows.Forms.ToolTip
End Class

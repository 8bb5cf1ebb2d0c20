<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfig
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfig))
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnHelp = New System.Windows.Forms.Button
        Me.tipHelp = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipImport = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipOK = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipCancel = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnClear = New System.Windows.Forms.Button
        Me.tipClear = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipIncludeOrphans = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipRollupCT = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipIncludeFiltered = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnDefcon = New System.Windows.Forms.Button
        Me.tipDefcon = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkRollupCT = New System.Windows.Forms.CheckBox
        Me.tblMarkerSet = New System.Windows.Forms.TableLayoutPanel
        Me.lblMarkerCountHeading = New System.Windows.Forms.Label
        Me.lblMutexHeading = New System.Windows.Forms.Label
        Me.lblBehaviourHeading = New System.Windows.Forms.Label
        Me.lblGroupHeading = New System.Windows.Forms.Label
        Me.chkIncludeFiltered = New System.Windows.Forms.CheckBox
        Me.lblTableTitle = New System.Windows.Forms.Label
        Me.btnImport = New System.Windows.Forms.Button
        Me.chkIncludeOrphans = New System.Windows.Forms.CheckBox
        Me.chkIgnoreLegends = New System.Windows.Forms.CheckBox
        Me.grpSettings = New System.Windows.Forms.GroupBox
        Me.pnlMarkerSet = New System.Windows.Forms.Panel
        Me.tipIgnoreLegends = New System.Windows.Forms.ToolTip(Me.components)
        Me.tblMarkerSet.SuspendLayout()
        Me.grpSettings.SuspendLayout()
        Me.pnlMarkerSet.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(502, 402)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(88, 24)
        Me.btnOK.TabIndex = 101
        Me.btnOK.Text = "Save"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(594, 402)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(88, 24)
        Me.btnCancel.TabIndex = 103
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnHelp
        '
        Me.btnHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnHelp.Location = New System.Drawing.Point(15, 402)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(88, 24)
        Me.btnHelp.TabIndex = 100
        Me.btnHelp.Text = "Help"
        Me.btnHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'btnClear
        '
        Me.btnClear.Location = New System.Drawing.Point(282, 402)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(88, 24)
        Me.btnClear.TabIndex = 104
        Me.btnClear.Text = "Clear all"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'btnDefcon
        '
        Me.btnDefcon.Location = New System.Drawing.Point(376, 402)
        Me.btnDefcon.Name = "btnDefcon"
        Me.btnDefcon.Size = New System.Drawing.Size(120, 24)
        Me.btnDefcon.TabIndex = 105
        Me.btnDefcon.Text = "Default"
        Me.btnDefcon.UseVisualStyleBackColor = True
        '
        'chkRollupCT
        '
        Me.chkRollupCT.AutoSize = True
        Me.chkRollupCT.Location = New System.Drawing.Point(16, 19)
        Me.chkRollupCT.Name = "chkRollupCT"
        Me.chkRollupCT.Size = New System.Drawing.Size(132, 17)
        Me.chkRollupCT.TabIndex = 1
        Me.chkRollupCT.Text = "Roll up to central topic"
        Me.chkRollupCT.UseVisualStyleBackColor = True
        '
        'tblMarkerSet
        '
        Me.tblMarkerSet.AutoSize = True
        Me.tblMarkerSet.BackColor = System.Drawing.Color.White
        Me.tblMarkerSet.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.tblMarkerSet.ColumnCount = 4
        Me.tblMarkerSet.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 140.0!))
        Me.tblMarkerSet.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.tblMarkerSet.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 85.0!))
        Me.tblMarkerSet.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 344.0!))
        Me.tblMarkerSet.Controls.Add(Me.lblMarkerCountHeading, 1, 0)
        Me.tblMarkerSet.Controls.Add(Me.lblMutexHeading, 2, 0)
        Me.tblMarkerSet.Controls.Add(Me.lblBehaviourHeading, 3, 0)
        Me.tblMarkerSet.Controls.Add(Me.lblGroupHeading, 0, 0)
        Me.tblMarkerSet.Location = New System.Drawing.Point(3, 3)
        Me.tblMarkerSet.Name = "tblMarkerSet"
        Me.tblMarkerSet.RowCount = 1
        Me.tblMarkerSet.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblMarkerSet.Size = New System.Drawing.Size(644, 41)
        Me.tblMarkerSet.TabIndex = 4
        '
        'lblMarkerCountHeading
        '
        Me.lblMarkerCountHeading.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblMarkerCountHeading.AutoSize = True
        Me.lblMarkerCountHeading.Location = New System.Drawing.Point(145, 1)
        Me.lblMarkerCountHeading.Name = "lblMarkerCountHeading"
        Me.lblMarkerCountHeading.Size = New System.Drawing.Size(64, 39)
        Me.lblMarkerCountHeading.TabIndex = 1
        Me.lblMarkerCountHeading.Text = "Count"
        Me.lblMarkerCountHeading.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMutexHeading
        '
        Me.lblMutexHeading.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblMutexHeading.AutoSize = True
        Me.lblMutexHeading.Location = New System.Drawing.Point(216, 1)
        Me.lblMutexHeading.Name = "lblMutexHeading"
        Me.lblMutexHeading.Size = New System.Drawing.Size(79, 39)
        Me.lblMutexHeading.TabIndex = 2
        Me.lblMutexHeading.Text = "Mutex"
        Me.lblMutexHeading.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblBehaviourHeading
        '
        Me.lblBehaviourHeading.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblBehaviourHeading.AutoSize = True
        Me.lblBehaviourHeading.Location = New System.Drawing.Point(302, 1)
        Me.lblBehaviourHeading.Name = "lblBehaviourHeading"
        Me.lblBehaviourHeading.Size = New System.Drawing.Size(338, 39)
        Me.lblBehaviourHeading.TabIndex = 3
        Me.lblBehaviourHeading.Text = "Behaviour"
        Me.lblBehaviourHeading.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblGroupHeading
        '
        Me.lblGroupHeading.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblGroupHeading.AutoSize = True
        Me.lblGroupHeading.Location = New System.Drawing.Point(4, 1)
        Me.lblGroupHeading.Name = "lblGroupHeading"
        Me.lblGroupHeading.Size = New System.Drawing.Size(77, 39)
        Me.lblGroupHeading.TabIndex = 0
        Me.lblGroupHeading.Text = "Group heading"
        Me.lblGroupHeading.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkIncludeFiltered
        '
        Me.chkIncludeFiltered.AutoSize = True
        Me.chkIncludeFiltered.Location = New System.Drawing.Point(256, 19)
        Me.chkIncludeFiltered.Name = "chkIncludeFiltered"
        Me.chkIncludeFiltered.Size = New System.Drawing.Size(126, 17)
        Me.chkIncludeFiltered.TabIndex = 2
        Me.chkIncludeFiltered.Text = "Include filtered topics"
        Me.chkIncludeFiltered.UseVisualStyleBackColor = True
        '
        'lblTableTitle
        '
        Me.lblTableTitle.AutoSize = True
        Me.lblTableTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTableTitle.Location = New System.Drawing.Point(18, 79)
        Me.lblTableTitle.Name = "lblTableTitle"
        Me.lblTableTitle.Size = New System.Drawing.Size(64, 13)
        Me.lblTableTitle.TabIndex = 3
        Me.lblTableTitle.Text = "Table title"
        '
        'btnImport
        '
        Me.btnImport.Location = New System.Drawing.Point(16, 43)
        Me.btnImport.Name = "btnImport"
        Me.btnImport.Size = New System.Drawing.Size(166, 20)
        Me.btnImport.TabIndex = 3
        Me.btnImport.Text = "Import orphan markers"
        Me.btnImport.UseVisualStyleBackColor = True
        '
        'chkIncludeOrphans
        '
        Me.chkIncludeOrphans.AutoSize = True
        Me.chkIncludeOrphans.Location = New System.Drawing.Point(256, 46)
        Me.chkIncludeOrphans.Name = "chkIncludeOrphans"
        Me.chkIncludeOrphans.Size = New System.Drawing.Size(102, 17)
        Me.chkIncludeOrphans.TabIndex = 5
        Me.chkIncludeOrphans.Text = "Include orphans"
        Me.chkIncludeOrphans.UseVisualStyleBackColor = True
        '
        'chkIgnoreLegends
        '
        Me.chkIgnoreLegends.AutoSize = True
        Me.chkIgnoreLegends.Location = New System.Drawing.Point(256, 69)
        Me.chkIgnoreLegends.Name = "chkIgnoreLegends"
        Me.chkIgnoreLegends.Size = New System.Drawing.Size(122, 17)
        Me.chkIgnoreLegends.TabIndex = 6
        Me.chkIgnoreLegends.Text = "Ignore legend topics"
        Me.chkIgnoreLegends.UseVisualStyleBackColor = True
        '
        'grpSettings
        '
        Me.grpSettings.Controls.Add(Me.pnlMarkerSet)
        Me.grpSettings.Controls.Add(Me.chkIgnoreLegends)
        Me.grpSettings.Controls.Add(Me.chkIncludeOrphans)
        Me.grpSettings.Controls.Add(Me.btnImport)
        Me.grpSettings.Controls.Add(Me.lblTableTitle)
        Me.grpSettings.Controls.Add(Me.chkIncludeFiltered)
        Me.grpSettings.Controls.Add(Me.chkRollupCT)
        Me.grpSettings.Location = New System.Drawing.Point(12, 12)
        Me.grpSettings.Name = "grpSettings"
        Me.grpSettings.Size = New System.Drawing.Size(676, 384)
        Me.grpSettings.TabIndex = 4
        Me.grpSettings.TabStop = False
        Me.grpSettings.Text = "Map settings"
        '
        'pnlMarkerSet
        '
        Me.pnlMarkerSet.AutoScroll = True
        Me.pnlMarkerSet.Controls.Add(Me.tblMarkerSet)
        Me.pnlMarkerSet.Location = New System.Drawing.Point(6, 98)
        Me.pnlMarkerSet.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlMarkerSet.Name = "pnlMarkerSet"
        Me.pnlMarkerSet.Size = New System.Drawing.Size(664, 279)
        Me.pnlMarkerSet.TabIndex = 7
        '
        'frmConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(700, 438)
        Me.Controls.Add(Me.btnDefcon)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.grpSettings)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfig"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Caption"
        Me.tblMarkerSet.ResumeLayout(False)
        Me.tblMarkerSet.PerformLayout()
        Me.grpSettings.ResumeLayout(False)
        Me.grpSettings.PerformLayout()
        Me.pnlMarkerSet.ResumeLayout(False)
        Me.pnlMarkerSet.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents tipHelp As System.Windows.Forms.ToolTip
    Friend WithEvents tipImport As System.Windows.Forms.ToolTip
    Friend WithEvents tipOK As System.Windows.Forms.ToolTip
    Friend WithEvents tipCancel As System.Windows.Forms.ToolTip
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents tipClear As System.Windows.Forms.ToolTip
    Friend WithEvents tipIncludeOrphans As System.Windows.Forms.ToolTip
    Friend WithEvents tipRollupCT As System.Windows.Forms.ToolTip
    Friend WithEvents tipIncludeFiltered As System.Windows.Forms.ToolTip
    Friend WithEvents btnDefcon As System.Windows.Forms.Button
    Friend WithEvents tipDefcon As System.Windows.Forms.ToolTip
    Friend WithEvents chkRollupCT As System.Windows.Forms.CheckBox
    Friend WithEvents tblMarkerSet As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblMarkerCountHeading As System.Windows.Forms.Label
    Friend WithEvents lblMutexHeading As System.Windows.Forms.Label
    Friend WithEvents lblBehaviourHeading As System.Windows.Forms.Label
    Friend WithEvents lblGroupHeading As System.Windows.Forms.Label
    Friend WithEvents chkIncludeFiltered As System.Windows.Forms.CheckBox
    Friend WithEvents lblTableTitle As System.Windows.Forms.Label
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents chkIncludeOrphans As System.Windows.Forms.CheckBox
    Friend WithEvents chkIgnoreLegends As System.Windows.Forms.CheckBox
    Friend WithEvents grpSettings As System.Windows.Forms.GroupBox
    Friend WithEvents tipIgnoreLegends As System.Windows.Forms.ToolTip
    Friend WithEvents pnlMarkerSet As System.Windows.Forms.Panel
End Class

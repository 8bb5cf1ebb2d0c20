<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
    Inherits frmSplash
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    'The controls of frmSplash are made by its own InitializeComponent; only the About rows are added here.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblUpdates = New System.Windows.Forms.Label
        Me.lnkReadMeFirst = New System.Windows.Forms.LinkLabel
        Me.lnkVendorHome = New System.Windows.Forms.LinkLabel
        Me.SuspendLayout()
        '
        'lblUpdates
        '
        Me.lblUpdates.AutoSize = True
        Me.lblUpdates.Location = New System.Drawing.Point(20, 287)
        Me.lblUpdates.Name = "lblUpdates"
        Me.lblUpdates.Size = New System.Drawing.Size(47, 13)
        Me.lblUpdates.TabIndex = 12
        Me.lblUpdates.Text = "Updates"
        '
        'lnkReadMeFirst
        '
        Me.lnkReadMeFirst.AutoSize = True
        Me.lnkReadMeFirst.Location = New System.Drawing.Point(20, 310)
        Me.lnkReadMeFirst.Name = "lnkReadMeFirst"
        Me.lnkReadMeFirst.Size = New System.Drawing.Size(73, 13)
        Me.lnkReadMeFirst.TabIndex = 13
        Me.lnkReadMeFirst.TabStop = True
        Me.lnkReadMeFirst.Text = "Read me first"
        '
        'lnkVendorHome
        '
        Me.lnkVendorHome.AutoSize = True
        Me.lnkVendorHome.Location = New System.Drawing.Point(20, 333)
        Me.lnkVendorHome.Name = "lnkVendorHome"
        Me.lnkVendorHome.Size = New System.Drawing.Size(61, 13)
        Me.lnkVendorHome.TabIndex = 14
        Me.lnkVendorHome.TabStop = True
        Me.lnkVendorHome.Text = "Home page"
        '
        'frmAbout
        '
        Me.Controls.Add(Me.lblUpdates)
        Me.Controls.Add(Me.lnkReadMeFirst)
        Me.Controls.Add(Me.lnkVendorHome)
        Me.Name = "frmAbout"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region

	Friend WithEvents lblUpdates As System.Windows.Forms.Label
	Friend WithEvents lnkReadMeFirst As System.Windows.Forms.LinkLabel
	Friend WithEvents lnkVendorHome As System.Windows.Forms.LinkLabel
End Class

''' <summary>
''' Modal question whether a marker the user set by hand may be replaced by a managed one. The
''' caller sets HeaderText and BodyText (messages 401 and 402) and calls ShowDialog: Yes replaces
''' and goes on, Cancel stops the update (closing the window counts as Cancel).
''' </summary>
Friend Class frmOverwrite

#Region "Base Form Functions"

    Friend Sub New()
        MyBase.New()

        InitializeComponent()
        With Me
            .Text = Utilities.f_GetMessage(403)
            .btnYes.Text = Ribbon.f_CropShortcut(Utilities.f_GetMessage(404))
            .btnCancel.Text = Ribbon.f_CropShortcut(Utilities.f_GetMessage(405))
            .lblHeader.Text = ""
            .lblBody.Text = ""
        End With

    End Sub

    ''' <summary>
    ''' Companion of New, called before Dispose: empties the texts.
    ''' </summary>
    Friend Sub Destroy()
        Me.lblHeader.Text = ""
        Me.lblBody.Text = ""
    End Sub

#End Region

#Region "Form Routines"

    Friend Property HeaderText() As String
        Get
            Return lblHeader.Text
        End Get
        Set(ByVal Value As String)
            lblHeader.Text = Value
            p_Resize()
        End Set
    End Property

    Friend Property BodyText() As String
        Get
            Return lblBody.Text
        End Get
        Set(ByVal Value As String)
            lblBody.Text = Value
            p_Resize()
        End Set
    End Property

    Private Sub p_Resize()

        ' set the location of the controls: header, body wrapped at the form width, buttons.

        Const l_MARGIN As Integer = 10
        Dim l_nTop As Integer = l_MARGIN
        Dim l_ProposedLabelSize As New System.Drawing.Size(Me.ClientSize.Width - 2 * l_MARGIN, 0)

        With Me
            .lblHeader.Left = l_MARGIN
            .lblHeader.Top = l_nTop
            l_nTop += .lblHeader.Height + l_MARGIN

            .lblBody.Left = l_MARGIN
            .lblBody.Top = l_nTop
            .lblBody.Width = l_ProposedLabelSize.Width
            .lblBody.Height = .lblBody.GetPreferredSize(l_ProposedLabelSize).Height
            l_nTop += .lblBody.Height + (l_MARGIN * 2)

            .btnCancel.Top = l_nTop
            .btnCancel.Left = .ClientSize.Width - l_MARGIN - .btnCancel.Width
            .btnYes.Top = l_nTop
            .btnYes.Left = .btnCancel.Left - l_MARGIN - .btnYes.Width
            l_nTop += .btnYes.Height + l_MARGIN

            ' Only the height changes.
            .ClientSize = New System.Drawing.Size(.ClientSize.Width, l_nTop)
        End With

    End Sub

#End Region

End Class

''' <summary>
''' Modal date prompt: the caller sets Prompt and TargetDate and calls ShowDialog; on
''' DialogResult.OK it reads the chosen date back from TargetDate. Cancel (or closing the window)
''' leaves the caller's date as it was.
''' </summary>
Friend Class frmDatePicker

#Region "Base Form Functions"

    Friend Sub New()
        MyBase.New()

        InitializeComponent()
        With Me
            .Text = Utilities.f_GetMessage(406)
            .btnOK.Text = Ribbon.f_CropShortcut(Utilities.f_GetMessage(407))
            .btnCancel.Text = Ribbon.f_CropShortcut(Utilities.f_GetMessage(405))
            .lblPrompt.Text = ""
        End With

    End Sub

#End Region

#Region "Form Routines"

    Friend Property Prompt() As String
        Get
            Return lblPrompt.Text
        End Get
        Set(ByVal Value As String)
            lblPrompt.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' The date only; the time of day is dropped.
    ''' </summary>
    Friend Property TargetDate() As Date
        Get
            Return dtpTargetDate.Value.Date
        End Get
        Set(ByVal Value As Date)
            dtpTargetDate.Value = Value.Date
        End Set
    End Property

#End Region

End Class

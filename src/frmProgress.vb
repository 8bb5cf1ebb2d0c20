''' <summary>
''' Modeless progress bar shown while the markers of a whole map are updated or removed.
''' SetMaximum with a positive count shows it, starting from 0; SetMaximum(0) hides it again.
''' clsMarkerGroup hides it only while its overwrite prompt is open.
''' </summary>
Friend Class frmProgress

#Region "Base Form Functions"

    Friend Sub New()
        MyBase.New()

        InitializeComponent()
        Me.Text = My.Resources.T_AddInDisplayName

    End Sub

#End Region

#Region "Form Routines"

    Friend Sub SetMaximum(ByVal i_Maximum As Integer)

        ' set the number of steps and show or hide the form.

        If i_Maximum > 0 Then
            Me.barProgress.Maximum = i_Maximum
            Me.barProgress.Value = 0
            Me.Show()
            Me.Refresh()
        Else
            Me.Hide()
            Me.barProgress.Value = 0
        End If

    End Sub

    Friend Sub PerformStep()

        ' one step on; the bar stops at its maximum. The caller keeps the UI thread busy, so the
        ' form is repainted here.

        Me.barProgress.PerformStep()
        If Me.Visible Then Me.barProgress.Refresh()

    End Sub

#End Region

End Class

' Stand-in for the host application, not the real host: pages of the host's Options dialog that
' show the add-in's windows. The host window raises InitializeData when the dialog opens and
' ValidateData then Submit on OK.

Namespace Mindjet.MindManager.Interop

    Public Class OptionPanes_
        Inherits HostIndexedList_(Of OptionPane)

        Public Function Add(i_HWnd As Integer, s_Title As String) As OptionPane
            Dim m_Pane As New OptionPane(Me, i_HWnd, s_Title)
            m__Items.Add(m_Pane)
            Return m_Pane
        End Function

        Friend Sub Remove(m_Pane As OptionPane)
            m__Items.Remove(m_Pane)
        End Sub

    End Class

    Public Class OptionPane

        Private ReadOnly m__Parent As OptionPanes_
        Private ReadOnly i__HWnd As Integer
        Private ReadOnly s__Title As String

        Public Event InitializeData(pOptionPane As OptionPane)
        Public Event ValidateData(pOptionPane As OptionPane, ByRef pIsValid As Boolean)
        Public Event Submit(pOptionPane As OptionPane)

        Friend Sub New(m_Parent As OptionPanes_, i_HWnd As Integer, s_Title As String)
            m__Parent = m_Parent
            i__HWnd = i_HWnd
            s__Title = s_Title
        End Sub

        Public ReadOnly Property hWnd As Integer
            Get
                Return i__HWnd
            End Get
        End Property

        Public ReadOnly Property Title As String
            Get
                Return s__Title
            End Get
        End Property

        Public Sub Delete()
            m__Parent.Remove(Me)
        End Sub

        ''' <summary>Host side: the Options dialog opens.</summary>
        Public Sub RaiseInitializeData()
            RaiseEvent InitializeData(Me)
        End Sub

        ''' <summary>Host side: OK was pressed; True when the page accepts its data (the default).</summary>
        Public Function RaiseValidateData() As Boolean
            Dim b_IsValid As Boolean = True
            RaiseEvent ValidateData(Me, b_IsValid)
            Return b_IsValid
        End Function

        ''' <summary>Host side: the dialog's data is accepted.</summary>
        Public Sub RaiseSubmit()
            RaiseEvent Submit(Me)
        End Sub

    End Class

End Namespace

' Stand-in for the host application, not the real host: task panes that show the add-in's windows.
' A pane holds a window handle; the host window finds the control with Control.FromHandle and docks it.

Namespace Mindjet.MindManager.Interop

    Public Class TaskPanes_
        Inherits HostIndexedList_(Of TaskPane)

        ''' <summary>Adds a pane and makes it the active (visible) one.</summary>
        Public Function Add(i_HWnd As Integer, s_IconPath As String, s_Caption As String, s_TabCaption As String) As TaskPane
            Dim m_Pane As New TaskPane(Me, i_HWnd, s_IconPath, s_Caption, s_TabCaption)
            m__Items.Add(m_Pane)
            m_Pane.Activate()
            Return m_Pane
        End Function

        Friend Sub Remove(m_Pane As TaskPane)
            m__Items.Remove(m_Pane)
        End Sub

    End Class

    Public Class TaskPane

        Private ReadOnly m__Parent As TaskPanes_
        Private ReadOnly s__IconPath As String

        Friend Sub New(m_Parent As TaskPanes_, i_HWnd As Integer, s_IconPath As String, s_Caption As String, s_TabCaption As String)
            m__Parent = m_Parent
            hWnd = i_HWnd
            s__IconPath = s_IconPath
            Caption = s_Caption
            TabCaption = s_TabCaption
        End Sub

        ''' <summary>The window shown in the pane.</summary>
        Public Property hWnd As Integer
        Public Property Caption As String
        Public Property TabCaption As String

        Public ReadOnly Property IconPath As String
            Get
                Return s__IconPath
            End Get
        End Property

        Private b__Visible As Boolean

        ''' <summary>True for the pane on show (the last one activated).</summary>
        Public Property Visible As Boolean
            Get
                Return b__Visible
            End Get
            Friend Set(value As Boolean)
                b__Visible = value
            End Set
        End Property

        ''' <summary>Shows this pane and hides the others (one pane is on show at a time).</summary>
        Public Sub Activate()
            For Each m_Pane As TaskPane In m__Parent
                m_Pane.Visible = m_Pane Is Me
            Next
        End Sub

        Public Sub Delete()
            m__Parent.Remove(Me)
        End Sub

    End Class

End Namespace

' Stand-in for the host application, not the real host: commands and the controls (buttons) that
' show them. The host window calls Execute on a click and QueryState when it is idle.

Namespace Mindjet.MindManager.Interop

    Public Class Commands_

        Public Function Add(s_ProgId As String, s_CommandName As String) As Command
            Return New Command()
        End Function

    End Class

    Public Class Command

        Public Property Caption As String = ""
        Public Property ImagePath As String = ""
        Public Property LargeImagePath As String = ""
        Public Property ToolTip As String = ""
        Public Property UndoCaption As String = ""

        Public Event Click()
        Public Event UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean)

        ''' <summary>Host side: the user clicked a control of this command.</summary>
        Public Sub Execute()
            RaiseEvent Click()
        End Sub

        ''' <summary>Host side: asks the command for its state; enabled and unchecked unless a handler says otherwise.</summary>
        Public Sub QueryState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean)
            b_Enabled = True
            b_Checked = False
            RaiseEvent UpdateState(b_Enabled, b_Checked)
        End Sub

    End Class

    ''' <summary>A button for a command, in a ribbon group, a popup menu or under another control.</summary>
    Public Class Control

        Private ReadOnly m__Parent As Controls_
        Private ReadOnly m__Command As Command
        Private ReadOnly m__Controls As New Controls_()

        Friend Sub New(m_Parent As Controls_, m_Command As Command)
            m__Parent = m_Parent
            m__Command = m_Command
        End Sub

        Public ReadOnly Property Command As Command
            Get
                Return m__Command
            End Get
        End Property

        Public ReadOnly Property Caption As String
            Get
                Return m__Command.Caption
            End Get
        End Property

        Public ReadOnly Property Controls As Controls_
            Get
                Return m__Controls
            End Get
        End Property

        ''' <summary>Removes the control from the collection that holds it.</summary>
        Public Sub Delete()
            m__Parent.Remove(Me)
        End Sub

    End Class

    Public Class Controls_
        Inherits HostCountedList_(Of Control)

        Public Function AddButton(m_Command As Command) As Control
            Dim m_Control As New Control(Me, m_Command)
            m__Items.Add(m_Control)
            Return m_Control
        End Function

        Friend Sub Remove(m_Control As Control)
            m__Items.Remove(m_Control)
        End Sub

    End Class

End Namespace

' Stand-in for the host application, not the real host: the menu that the host shows on a topic.

Namespace Mindjet.MindManager.Interop

    Public Class PopupMenu

        Private ReadOnly m__Controls As New Controls_()

        Public ReadOnly Property Controls As Controls_
            Get
                Return m__Controls
            End Get
        End Property

    End Class

End Namespace

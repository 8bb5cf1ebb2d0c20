' Stand-in for the host application, not the real host: the user-interface side of the host's
' Application (ribbon, commands, task panes, option panes, popup menu and the registries that the
' add-in only counts). The host window in stubs/HostExample shows what is held here.

Namespace Mindjet.MindManager.Interop

    Partial Public Class Application

        Private ReadOnly m__Ribbon As New Ribbon_()
        Private ReadOnly m__Commands As New Commands_()
        Private ReadOnly m__TaskPanes As New TaskPanes_()
        Private ReadOnly m__OptionPanes As New OptionPanes_()
        Private ReadOnly m__ControlStripTypeRegistry As New ControlStripTypeRegistry_()
        Private ReadOnly m__CustomMdiWindows As New CustomMdiWindows_()
        Private ReadOnly m__BusinessTypeRegistry As New BusinessTypeRegistry_()
        Private ReadOnly m__TopicPopupMenu As New PopupMenu()

        Public ReadOnly Property Ribbon As Ribbon_
            Get
                Return m__Ribbon
            End Get
        End Property

        Public ReadOnly Property Commands As Commands_
            Get
                Return m__Commands
            End Get
        End Property

        ''' <summary>Task panes by 1-based index.</summary>
        Public ReadOnly Property TaskPanes As TaskPanes_
            Get
                Return m__TaskPanes
            End Get
        End Property

        Public ReadOnly Property OptionPanes As OptionPanes_
            Get
                Return m__OptionPanes
            End Get
        End Property

        Public ReadOnly Property ControlStripTypeRegistry As ControlStripTypeRegistry_
            Get
                Return m__ControlStripTypeRegistry
            End Get
        End Property

        Public ReadOnly Property CustomMdiWindows As CustomMdiWindows_
            Get
                Return m__CustomMdiWindows
            End Get
        End Property

        Public ReadOnly Property BusinessTypeRegistry As BusinessTypeRegistry_
            Get
                Return m__BusinessTypeRegistry
            End Get
        End Property

        ''' <summary>The menu shown on a topic; the window lists its controls.</summary>
        Public ReadOnly Property TopicPopupMenu As PopupMenu
            Get
                Return m__TopicPopupMenu
            End Get
        End Property

    End Class

    ''' <summary>Control strip types registered with the host: none in the stand-in.</summary>
    Public Class ControlStripTypeRegistry_
        Inherits HostCountedList_(Of ControlStripType)

        Public Sub New()
            MyBase.New(b_Live:=True)
        End Sub

    End Class

    Public Class ControlStripType

        Private ReadOnly s__Uri As String

        Friend Sub New(s_Uri As String)
            s__Uri = s_Uri
        End Sub

        Public ReadOnly Property Uri As String
            Get
                Return s__Uri
            End Get
        End Property

    End Class

    ''' <summary>Custom MDI windows: none in the stand-in.</summary>
    Public Class CustomMdiWindows_

        Public ReadOnly Property Count As Integer
            Get
                Return 0
            End Get
        End Property

    End Class

    ''' <summary>Business types: none in the stand-in.</summary>
    Public Class BusinessTypeRegistry_

        Public ReadOnly Property Count As Integer
            Get
                Return 0
            End Get
        End Property

    End Class

End Namespace

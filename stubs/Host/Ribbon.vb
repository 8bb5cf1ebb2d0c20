' Stand-in for the host application, not the real host: the ribbon with its tabs, groups and
' group controls. Home, View and Tools exist from the start.

Namespace Mindjet.MindManager.Interop

    Public Enum MmRibbonTab
        mmRibbonTabMMHome = 1
        mmRibbonTabMMView = 2
        mmRibbonTabMMTools = 3
    End Enum

    Public Class Ribbon_

        Private ReadOnly m__Tabs As New RibbonTabs_()
        Private ReadOnly m__ApplicationMenu As New ApplicationMenu_()

        Public ReadOnly Property Tabs As RibbonTabs_
            Get
                Return m__Tabs
            End Get
        End Property

        Public ReadOnly Property ApplicationMenu As ApplicationMenu_
            Get
                Return m__ApplicationMenu
            End Get
        End Property

    End Class

    Public Class ApplicationMenu_

        Private ReadOnly m__MenuControls As New MenuControls_()

        Public ReadOnly Property MenuControls As MenuControls_
            Get
                Return m__MenuControls
            End Get
        End Property

    End Class

    ''' <summary>The application menu's controls: none in the stand-in.</summary>
    Public Class MenuControls_

        Public ReadOnly Property Count As Integer
            Get
                ' The count is fixed at 0 here, so code that counts the application menu's
                ' controls always sees none, whereas the real host reports the controls the menu
                ' holds.
                Return 0
            End Get
        End Property

    End Class

    Public Class RibbonTabs_
        Inherits HostList_(Of RibbonTab)

        Public Sub New()
            MyBase.New(New List(Of RibbonTab) From {
                New RibbonTab("Home", "urn:host-standin:tab:home", MmRibbonTab.mmRibbonTabMMHome),
                New RibbonTab("View", "urn:host-standin:tab:view", MmRibbonTab.mmRibbonTabMMView),
                New RibbonTab("Tools", "urn:host-standin:tab:tools", MmRibbonTab.mmRibbonTabMMTools)})
        End Sub

        Public Function FindRibbonTab(e_Tab As MmRibbonTab) As RibbonTab
            Return m__Items.FirstOrDefault(Function(o) o.Kind = e_Tab)
        End Function

        Public Function FindRibbonTabByUri(s_Uri As String) As RibbonTab
            Return m__Items.FirstOrDefault(Function(o) o.Uri = s_Uri)
        End Function

        ''' <summary>A 1-based index inside the list inserts there; any other index appends.</summary>
        Public Function Add(i_Index As Integer, s_DisplayName As String, s_Uri As String) As RibbonTab
            Dim o_Tab As New RibbonTab(s_DisplayName, s_Uri, 0)
            If i_Index >= 1 AndAlso i_Index <= m__Items.Count Then
                m__Items.Insert(i_Index - 1, o_Tab)
            Else
                m__Items.Add(o_Tab)
            End If
            Return o_Tab
        End Function

    End Class

    Public Class RibbonTab

        Private ReadOnly s__DisplayName As String
        Private ReadOnly s__Uri As String
        Private ReadOnly m__Groups As New RibbonGroups_()
        Friend ReadOnly Kind As MmRibbonTab

        Friend Sub New(s_DisplayName As String, s_Uri As String, e_Kind As MmRibbonTab)
            s__DisplayName = s_DisplayName
            s__Uri = s_Uri
            Kind = e_Kind
        End Sub

        Public ReadOnly Property DisplayName As String
            Get
                Return s__DisplayName
            End Get
        End Property

        Public ReadOnly Property Uri As String
            Get
                Return s__Uri
            End Get
        End Property

        Public ReadOnly Property Groups As RibbonGroups_
            Get
                Return m__Groups
            End Get
        End Property

    End Class

    Public Class RibbonGroups_
        Inherits HostList_(Of RibbonGroup)

        ''' <summary>A 1-based index inside the list inserts there; any other index appends.</summary>
        Public Function Add(i_Index As Integer, s_Caption As String, s_Uri As String, s_ImagePath As String) As RibbonGroup
            ' The image path is dropped in this stub, so the group gets no image, while the real
            ' host shows that file as the group's icon.
            Dim o_Group As New RibbonGroup(Me, s_Caption, s_Uri)
            If i_Index >= 1 AndAlso i_Index <= m__Items.Count Then
                m__Items.Insert(i_Index - 1, o_Group)
            Else
                m__Items.Add(o_Group)
            End If
            Return o_Group
        End Function

        Public Function FindRibbonGroupByUri(s_Uri As String) As RibbonGroup
            Return m__Items.FirstOrDefault(Function(o) o.Uri = s_Uri)
        End Function

        Friend Sub Remove(o_Group As RibbonGroup)
            m__Items.Remove(o_Group)
        End Sub

    End Class

    Public Class RibbonGroup

        Private ReadOnly m__Parent As RibbonGroups_
        Private ReadOnly s__DisplayName As String
        Friend ReadOnly Uri As String
        Private ReadOnly m__GroupControls As New GroupControls_()

        Friend Sub New(m_Parent As RibbonGroups_, s_DisplayName As String, s_Uri As String)
            m__Parent = m_Parent
            s__DisplayName = s_DisplayName
            Uri = s_Uri
        End Sub

        Public ReadOnly Property DisplayName As String
            Get
                Return s__DisplayName
            End Get
        End Property

        Public ReadOnly Property GroupControls As GroupControls_
            Get
                Return m__GroupControls
            End Get
        End Property

        ''' <summary>Removes the group, with its controls, from its tab.</summary>
        Public Sub Delete()
            m__Parent.Remove(Me)
        End Sub

    End Class

    ''' <summary>The buttons of a ribbon group.</summary>
    Public Class GroupControls_
        Inherits Controls_

    End Class

End Namespace

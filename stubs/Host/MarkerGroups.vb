' Stand-in for the host application's object model, not the real host: a map's marker groups and
' their markers (label, icon, colour).

Namespace Mindjet.MindManager.Interop

    ''' <summary>The marker groups of a map, in order.</summary>
    Public Class MapMarkerGroups
        Inherits HostList_(Of MapMarkerGroup)

        Private ReadOnly m__Document As Document

        Friend Sub New(m_Document As Document)
            m__Document = m_Document
        End Sub

        Public Function AddMarkerGroup(name As String, type As MmMapMarkerGroupType) As MapMarkerGroup
            Dim m_Group As New MapMarkerGroup(Me, name, type)
            m__Items.Add(m_Group)
            Return m_Group
        End Function

    End Class

    ''' <summary>A marker group: name, type, mutual exclusion, read-only flag and markers (1-based).</summary>
    Public Class MapMarkerGroup
        Inherits HostIndexedList_(Of MapMarker)

        Private ReadOnly m__Groups As MapMarkerGroups
        Private ReadOnly e__Type As MmMapMarkerGroupType

        Friend Sub New(m_Groups As MapMarkerGroups, s_Name As String, e_Type As MmMapMarkerGroupType)
            m__Groups = m_Groups
            Name = s_Name
            e__Type = e_Type
            MutuallyExclusive = e_Type >= MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor AndAlso e_Type <= MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPercentage
        End Sub

        Public Property Name As String
        Public Property MutuallyExclusive As Boolean
        Public Property [ReadOnly] As Boolean = False

        Public ReadOnly Property Type As MmMapMarkerGroupType
            Get
                Return e__Type
            End Get
        End Property

        Private Function f_Add(m_Marker As MapMarker) As MapMarker
            m__Items.Add(m_Marker)
            Return m_Marker
        End Function

        Public Function AddIconMarker(label As String, icon As MmStockIcon) As MapMarker
            Return f_Add(New MapMarker(label, New Icon_(MmIconType.mmIconTypeStock, icon, ""), Nothing))
        End Function

        Public Function AddCustomIconMarker(label As String, signature As String) As MapMarker
            Return f_Add(New MapMarker(label, New Icon_(MmIconType.mmIconTypeCustom, MmStockIcon.mmIconNone, signature), Nothing))
        End Function

        Public Function AddColorMarker(label As String, argb As Integer) As MapMarker
            Return f_Add(New MapMarker(label, Nothing, New Color_(argb, False)))
        End Function

        ''' <summary>A marker that is only a label (text label, resource, category and tag groups).</summary>
        Public Function AddTextMarker(label As String) As MapMarker
            Return f_Add(New MapMarker(label, Nothing, Nothing))
        End Function

        Public Sub Delete()
            m__Groups.m__Items.Remove(Me)
        End Sub

    End Class

    ''' <summary>A marker of a group: its label, icon (stock or custom) and colour.</summary>
    Public Class MapMarker

        Private ReadOnly s__Label As String
        Private ReadOnly m__Icon As Icon_
        Private ReadOnly m__Color As Color_

        Friend Sub New(s_Label As String, m_Icon As Icon_, m_Color As Color_)
            s__Label = If(s_Label, "")
            m__Icon = If(m_Icon, New Icon_(MmIconType.mmIconTypeStock, MmStockIcon.mmIconNone, ""))
            m__Color = If(m_Color, New Color_(0, True))
        End Sub

        Public ReadOnly Property Label As String
            Get
                Return s__Label
            End Get
        End Property

        Public ReadOnly Property Icon As Icon_
            Get
                Return m__Icon
            End Get
        End Property

        ''' <summary>The marker's colour; automatic for markers that are not colour markers.</summary>
        Public ReadOnly Property Color As Color_
            Get
                Return m__Color
            End Get
        End Property

    End Class

    ''' <summary>A marker's icon: a stock icon or a custom icon signature.</summary>
    Public Class Icon_

        Private ReadOnly e__Type As MmIconType
        Private ReadOnly e__StockIcon As MmStockIcon
        Private ReadOnly s__Signature As String

        Friend Sub New(e_Type As MmIconType, e_StockIcon As MmStockIcon, s_Signature As String)
            e__Type = e_Type
            e__StockIcon = e_StockIcon
            s__Signature = If(s_Signature, "")
        End Sub

        Public ReadOnly Property Type As MmIconType
            Get
                Return e__Type
            End Get
        End Property

        Public ReadOnly Property StockIcon As MmStockIcon
            Get
                Return e__StockIcon
            End Get
        End Property

        Public ReadOnly Property CustomIconSignature As String
            Get
                Return s__Signature
            End Get
        End Property

        ''' <summary>The stock icon's image name: TaskPriorityIcon-n, TaskCompleteIcon-n, or the enum name without "mmStockIcon"; "" otherwise.</summary>
        Public ReadOnly Property Name As String
            Get
                Return f_StockIconName(e__Type, e__StockIcon)
            End Get
        End Property

        Friend Shared Function f_StockIconName(e_Type As MmIconType, e_Icon As MmStockIcon) As String
            If e_Type <> MmIconType.mmIconTypeStock OrElse e_Icon = MmStockIcon.mmIconNone Then Return ""
            Dim i_Value As Integer = CInt(e_Icon)
            If i_Value >= 1 AndAlso i_Value <= 9 Then Return "TaskPriorityIcon-" & i_Value.ToString
            If i_Value >= 20 AndAlso i_Value <= 28 Then Return "TaskCompleteIcon-" & (i_Value - 20).ToString
            Return e_Icon.ToString.Substring("mmStockIcon".Length)
        End Function

    End Class

End Namespace

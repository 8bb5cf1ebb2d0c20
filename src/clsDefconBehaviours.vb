Option Compare Binary
Option Explicit On
Option Strict On

Imports Microsoft.Win32
Imports Mindjet.MindManager.Interop

''' <summary>
''' The default configuration ("DEFCON") group behaviours: the behaviour of each marker group,
''' keyed by group type and clean group name (the name without its behaviour suffix, see
''' f_CleanGroupName), that applies to maps without a custom configuration. frmConfig fills it
''' with "save as default" (Clear, Add, Save); a new instance reads the saved entries back.
''' </summary>
''' <remarks>
''' Stored beside the other options, in the subkey DefconBehaviours of the options key: one string
''' value per entry, named Group1, Group2, ... in the order added, holding
''' "type|behaviour|clean name" with type and behaviour as numbers. Names are matched ignoring case.
''' </remarks>
Friend Class clsDefconBehaviours

#Region "Declarations"

    Private Structure structDefconBehaviour
        Friend e__Type As MmMapMarkerGroupType
        Friend s__Name As String
        Friend e__Behaviour As enumManagedBehaviour
    End Structure

    Private o__Entries() As structDefconBehaviour
    Private i__Count As Integer = 0

    Private Const T_DefconBehavioursKey As String = "DefconBehaviours"
    Private Const T_EntryValue As String = "Group"
    Private Const C_Separator As Char = "|"c

#End Region

#Region "Construction"

    Friend Sub New()
        MyBase.New()
        Me.Clear()
        p_Load()
    End Sub

    ''' <summary>
    ''' Reads Group1, Group2, ... until the first missing value. An entry that does not parse is
    ''' skipped.
    ''' </summary>
    Private Sub p_Load()
        Dim i_Entry As Integer = 1
        Dim s_Value As String
        Dim s_Parts() As String
        Dim i_Type As Integer
        Dim i_Behaviour As Integer

        Try
            Do
                s_Value = f_ReadStringOption(T_EntryValue & i_Entry.ToString, "", f_KeyName())
                If s_Value.Length = 0 Then Exit Do
                ' The name comes last, so a "|" inside it survives the split.
                s_Parts = s_Value.Split(New Char() {C_Separator}, 3)
                If s_Parts.Length = 3 AndAlso Integer.TryParse(s_Parts(0), i_Type) _
                        AndAlso Integer.TryParse(s_Parts(1), i_Behaviour) Then
                    Me.Add(CType(i_Type, MmMapMarkerGroupType), s_Parts(2), CType(i_Behaviour, enumManagedBehaviour))
                End If
                i_Entry += 1
            Loop
        Catch ex As Exception
            p_HandleError("While reading the default group behaviours", "", ex)
        End Try
    End Sub

    Private Function f_KeyName() As String
        Return My.Resources.T_OptionsRegKey & "\" & T_DefconBehavioursKey
    End Function

#End Region

#Region "Friend methods"

    Friend Sub Clear()
        o__Entries = Nothing
        i__Count = 0
    End Sub

    ''' <summary>
    ''' A second Add for the same type and name replaces the behaviour of the first.
    ''' </summary>
    Friend Sub Add(ByVal e_Type As MmMapMarkerGroupType, ByVal s_Name As String, _
                   ByVal e_Behaviour As enumManagedBehaviour)
        Dim i_Entry As Integer = f_Find(e_Type, s_Name)

        If i_Entry < 0 Then
            ReDim Preserve o__Entries(i__Count)
            i_Entry = i__Count
            i__Count += 1
            o__Entries(i_Entry).e__Type = e_Type
            o__Entries(i_Entry).s__Name = s_Name.Trim
        End If
        o__Entries(i_Entry).e__Behaviour = e_Behaviour
    End Sub

    ''' <summary>
    ''' Replaces the saved entries with the current ones.
    ''' </summary>
    Friend Sub Save()
        Dim i_Entry As Integer
        Dim rk_Behaviours As RegistryKey = Nothing

        Try
            ' Remove what was saved before
            rk_Behaviours = f_OpenOptionsRegKey(f_KeyName())
            For Each s_ValueName As String In rk_Behaviours.GetValueNames()
                rk_Behaviours.DeleteValue(s_ValueName, False)
            Next
            rk_Behaviours.Close()
        Catch ex As Exception
            p_HandleError("While clearing the default group behaviours", "", ex)
        End Try
        rk_Behaviours = Nothing

        For i_Entry = 0 To i__Count - 1
            With o__Entries(i_Entry)
                p_WriteStringOption(T_EntryValue & (i_Entry + 1).ToString, _
                                    CInt(.e__Type).ToString & C_Separator & CInt(.e__Behaviour).ToString & C_Separator & .s__Name, _
                                    f_KeyName())
            End With
        Next
    End Sub

    ''' <summary>
    ''' The default behaviour of the group; mgb_Unmanaged when the defaults do not name it.
    ''' </summary>
    Friend Function Behaviour(ByVal e_Type As MmMapMarkerGroupType, ByVal s_CleanName As String) As enumManagedBehaviour
        Dim i_Entry As Integer = f_Find(e_Type, s_CleanName)

        If i_Entry < 0 Then
            Return enumManagedBehaviour.mgb_Unmanaged
        Else
            Return o__Entries(i_Entry).e__Behaviour
        End If
    End Function

    ''' <summary>
    ''' True when at least one marker group of the map is managed by the defaults. Whether the map
    ''' has a custom configuration of its own is not looked at here.
    ''' </summary>
    Friend Function AppliesToMap(ByVal m_Document As Document) As Boolean
        Dim b_Result As Boolean = False

        If m_Document IsNot Nothing AndAlso i__Count > 0 Then
            For Each m_Group As MapMarkerGroup In m_Document.MapMarkerGroups
                If Behaviour(m_Group.Type, f_CleanGroupName(m_Group.Name.Trim)) <> enumManagedBehaviour.mgb_Unmanaged Then
                    b_Result = True
                    Exit For
                End If
            Next
        End If
        Return b_Result
    End Function

    ''' <summary>
    ''' One line with the count; b_Extended adds one line per entry.
    ''' </summary>
    Friend Function Dump(ByVal s_Prefix As String, ByVal b_Extended As Boolean) As String
        Dim i_Entry As Integer
        Dim s_Result As String

        s_Result = f_Format("%1%clsDefconBehaviours() Count = %2%", s_Prefix, i__Count.ToString)
        If b_Extended Then
            For i_Entry = 0 To i__Count - 1
                With o__Entries(i_Entry)
                    s_Result &= f_Format("%n%%1%  %2% %3% = %4%", s_Prefix, .e__Type.ToString, f_Quote(.s__Name), .e__Behaviour.ToString)
                End With
            Next
        End If
        Return s_Result
    End Function

#End Region

#Region "Implementation"

    ''' <summary>
    ''' Index of the entry with this type and name (case ignored), or -1.
    ''' </summary>
    Private Function f_Find(ByVal e_Type As MmMapMarkerGroupType, ByVal s_Name As String) As Integer
        Dim i_Entry As Integer
        Dim i_Found As Integer = -1

        s_Name = s_Name.Trim
        For i_Entry = 0 To i__Count - 1
            If o__Entries(i_Entry).e__Type = e_Type AndAlso _
               String.Equals(o__Entries(i_Entry).s__Name, s_Name, StringComparison.OrdinalIgnoreCase) Then
                i_Found = i_Entry
                Exit For
            End If
        Next
        Return i_Found
    End Function

#End Region

End Class

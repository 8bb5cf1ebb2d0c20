Option Strict On
Option Explicit On

Imports Mindjet.MindManager.Interop

''' <summary>
''' Active legends: topics in a map that show the map's marker groups. A group legend topic holds
''' one group's settings (type, clean name, mutually exclusive, behaviour) in attributes of the
''' add-in's namespace, and each of its marker legend subtopics carries one marker of that group
''' and the group type. The legends are written by clsMapMarkerSet.InsertGroupLegends, rewritten
''' from the configuration after Configure and on activation, and an edited legend is written back
''' to its marker group through clsMap.Configure(mcm_ActiveLegends). The topic popup menu of the
''' host gets two commands: insert the legends under the selected topic, and apply the selected
''' legend.
''' </summary>
Public Class clsActiveLegends

#Region "Enumerations"
    ''' <summary>
    ''' What to do with a group legend whose marker group is no longer in the map. Stored by
    ''' clsOptions as 0 to 2, in the order of the options combo (messages 386 to 388).
    ''' </summary>
    Public Enum enumGroupRemovalPermission
        grp_Always = 0
        grp_Never = 1
        grp_AskMe = 2
    End Enum
#End Region

#Region "Constants"
    ' Attributes of a group legend topic, in the add-in's namespace (T_AddInNameSpace)
    Private Const T_GroupLegendAttr As String = "GroupLegend"                       ' "1" marks the topic as a group legend
    Private Const T_GroupLegendTypeAttr As String = "GroupLegend.Type"              ' group type as an integer
    Private Const T_GroupLegendNameAttr As String = "GroupLegend.Name"              ' clean group name (no suffix)
    Private Const T_GroupLegendMutexAttr As String = "GroupLegend.MutuallyExclusive" ' "1" or "0"
    Private Const T_GroupLegendBehaviourAttr As String = "GroupLegend.Behaviour"    ' enumManagedBehaviour as an integer
    ' Attribute of a marker legend topic: the group type as an integer
    Private Const T_MarkerLegendAttr As String = "MarkerLegend"

    ' Messages of the popup commands and of the removal question
    Private Const N_MsgInsertCaption As Integer = 471
    Private Const N_MsgApplyCaption As Integer = 472
    Private Const N_MsgInsertTip As Integer = 473
    Private Const N_MsgApplyTip As Integer = 474
    Private Const N_MsgRemovePrompt As Integer = 475
    Private Const N_MsgGroupMissing As Integer = 476
#End Region

#Region "Internal Fields"
    ' Topic popup menu: insert legends
    Private WithEvents m__CmdInsertLegends As Command = Nothing
    Private m__BtnInsertLegends As Mindjet.MindManager.Interop.Control = Nothing

    ' Topic popup menu: apply legend
    Private WithEvents m__CmdApplyLegend As Command = Nothing
    Private m__BtnApplyLegend As Mindjet.MindManager.Interop.Control = Nothing
#End Region

#Region "Creation and destruction"
    ''' <summary>
    ''' Registers the two commands in the host's topic popup menu. A failure is reported and
    ''' leaves the menu without them; the legends themselves still work.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        p_AddPopupButton(m__CmdInsertLegends, N_MsgInsertCaption, N_MsgInsertTip, m__BtnInsertLegends)
        p_AddPopupButton(m__CmdApplyLegend, N_MsgApplyCaption, N_MsgApplyTip, m__BtnApplyLegend)
    End Sub

    ''' <summary>
    ''' Removes the popup controls. Clearing the WithEvents fields detaches the handlers.
    ''' </summary>
    Friend Sub Destroy()
        p_DeletePopupButton(m__BtnInsertLegends)
        p_DeletePopupButton(m__BtnApplyLegend)
        m__CmdInsertLegends = Nothing
        m__CmdApplyLegend = Nothing
    End Sub

    Private Sub p_AddPopupButton(ByRef m_Command As Command, ByVal i_MsgCaption As Integer, ByVal i_MsgTip As Integer, _
                                 ByRef m_Button As Mindjet.MindManager.Interop.Control)
        Dim s_Caption As String = f_GetMessage(i_MsgCaption)
        Dim s_Tip As String = f_GetMessage(i_MsgTip)

        ' Same command naming and caption handling as the ribbon buttons
        Ribbon.p_AddCommand(m_Command, s_Caption, s_Tip, "")
        If m_Command IsNot Nothing AndAlso m_Button Is Nothing Then
            Try
                m_Button = m_MindManager.TopicPopupMenu.Controls.AddButton(m_Command)
            Catch ex As Exception
                p_HandleError("While creating topic popup button", s_Caption, ex)
            End Try
        End If
    End Sub

    Private Sub p_DeletePopupButton(ByRef m_Button As Mindjet.MindManager.Interop.Control)
        If m_Button IsNot Nothing Then
            Try
                m_Button.Delete()
            Catch ex As Exception
                p_HandleError("While deleting topic popup button", "", ex)
            End Try
            m_Button = Nothing
        End If
    End Sub
#End Region

#Region "Popup commands"
    Private Sub p_CmdInsertLegends_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m__CmdInsertLegends.UpdateState
        b_Enabled = (o_Maps IsNot Nothing) AndAlso o_Maps.HasValidMap
        b_Checked = False
    End Sub

    ''' <summary>
    ''' Inserts one legend per marker group of the active map under the selected topic (under a
    ''' new main topic when nothing is selected). Without a usable licence the about box opens.
    ''' </summary>
    Private Sub p_CmdInsertLegends_Click() Handles m__CmdInsertLegends.Click
        If o_Maps Is Nothing OrElse Not o_Maps.HasValidMap Then Exit Sub
        If o_Options.License.HasUsableLicense Then
            Try
                o_Maps.ActiveMap.InsertGroupLegends()
            Catch ex As Exception
                p_HandleError("While inserting group legends", "", ex)
            End Try
        Else ' missing or expired license
            Ribbon.ShowAboutDialogue(0)
        End If
    End Sub

    ''' <summary>
    ''' Enabled only on a valid active map whose selected topic is a group legend or one of its
    ''' marker legends.
    ''' </summary>
    Private Sub p_CmdApplyLegend_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m__CmdApplyLegend.UpdateState
        Dim m_Topic As Topic = Nothing
        b_Enabled = False
        b_Checked = False
        If (o_Maps IsNot Nothing) AndAlso o_Maps.HasValidMap Then
            If f_GetPrimarySelection(m_Topic, o_Maps.ActiveMap.Document) Then
                b_Enabled = f_GroupLegendOf(m_Topic) IsNot Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the selected legend back to its marker group through the map's Configure, which
    ''' then restarts active or auto mode with the new configuration.
    ''' </summary>
    Private Sub p_CmdApplyLegend_Click() Handles m__CmdApplyLegend.Click
        Dim m_Topic As Topic = Nothing
        If o_Maps Is Nothing OrElse Not o_Maps.HasValidMap Then Exit Sub
        If o_Options.License.HasUsableLicense Then
            If f_GetPrimarySelection(m_Topic, o_Maps.ActiveMap.Document) Then
                If o_Maps.Configure(enumMapConfigurationMethod.mcm_ActiveLegends, m_Topic) Then
                    o_HotListPane.UpdateControls()
                End If
            End If
        Else ' missing or expired license
            Ribbon.ShowAboutDialogue(0)
        End If
    End Sub
#End Region

#Region "Writing legends"
    ''' <summary>
    ''' Marks m_Topic as a group legend. WriteGroupLegend then stores the group's settings.
    ''' </summary>
    Friend Sub AttachGroupLegend(ByVal m_Topic As Topic, ByVal b_SuspendEvents As Boolean)
        Dim b_Events As Boolean
        If b_SuspendEvents Then p_SuspendTopicEvents(b_Events)
        Try
            m_Topic.Attributes(T_AddInNameSpace).SetAttributeValue(T_GroupLegendAttr, "1")
        Catch ex As Exception
            p_HandleError("In clsActiveLegends.AttachGroupLegend()", "", ex)
        End Try
        If b_SuspendEvents Then p_RestoreTopicEvents(b_Events)
    End Sub

    ''' <summary>
    ''' Stores a group's settings on its legend topic. s_Name is the clean name (no suffix); the
    ''' behaviour is kept apart so that averaging and combining, which share a suffix, stay
    ''' distinct.
    ''' </summary>
    Friend Sub WriteGroupLegend(ByVal m_Topic As Topic, ByVal e_Type As MmMapMarkerGroupType, ByVal s_Name As String, _
                                ByVal b_IsMutex As Boolean, ByVal e_Behaviour As enumManagedBehaviour, _
                                ByVal b_SuspendEvents As Boolean)
        Dim b_Events As Boolean
        If b_SuspendEvents Then p_SuspendTopicEvents(b_Events)
        Try
            With m_Topic.Attributes(T_AddInNameSpace)
                .SetAttributeValue(T_GroupLegendTypeAttr, CInt(e_Type).ToString)
                .SetAttributeValue(T_GroupLegendNameAttr, s_Name)
                .SetAttributeValue(T_GroupLegendMutexAttr, CStr(IIf(b_IsMutex, "1", "0")))
                .SetAttributeValue(T_GroupLegendBehaviourAttr, CInt(e_Behaviour).ToString)
            End With
        Catch ex As Exception
            p_HandleError("In clsActiveLegends.WriteGroupLegend()", s_Name, ex)
        End Try
        If b_SuspendEvents Then p_RestoreTopicEvents(b_Events)
    End Sub

    ''' <summary>
    ''' With b_IsLegend, marks m_Topic as the legend of a marker of a group of type e_Type;
    ''' otherwise removes that mark.
    ''' </summary>
    Friend Sub WriteMarkerLegend(ByVal m_Topic As Topic, ByVal b_IsLegend As Boolean, ByVal b_SuspendEvents As Boolean, _
                                 ByVal e_Type As MmMapMarkerGroupType)
        Dim b_Events As Boolean
        If b_SuspendEvents Then p_SuspendTopicEvents(b_Events)
        Try
            If b_IsLegend Then
                m_Topic.Attributes(T_AddInNameSpace).SetAttributeValue(T_MarkerLegendAttr, CInt(e_Type).ToString)
            ElseIf f_HasAttribute(m_Topic, T_MarkerLegendAttr) Then
                m_Topic.Attributes(T_AddInNameSpace).DeleteAttribute(T_MarkerLegendAttr)
            End If
        Catch ex As Exception
            p_HandleError("In clsActiveLegends.WriteMarkerLegend()", "", ex)
        End Try
        If b_SuspendEvents Then p_RestoreTopicEvents(b_Events)
    End Sub
#End Region

#Region "Updating legends"
    ''' <summary>
    ''' Rewrites every group legend of m_Document from the map's current configuration. The
    ''' legends are collected first, so that a removed legend does not disturb the walk.
    ''' </summary>
    Friend Sub UpdateGroupLegends(ByVal m_Document As Document, ByVal b_SuspendEvents As Boolean)
        Dim o_Legends As New List(Of Topic)
        Dim m_Object As DocumentObject
        Dim m_Topic As Topic

        If m_Document Is Nothing Then Exit Sub
        Try
            For Each m_Object In m_Document.Range(MmRange.mmRangeAllTopics, True)
                m_Topic = TryCast(m_Object, Topic)
                If m_Topic IsNot Nothing AndAlso IsGroupLegend(m_Topic) Then o_Legends.Add(m_Topic)
            Next
            For Each m_Topic In o_Legends
                UpdateGroupLegend(m_Topic, b_SuspendEvents)
            Next
        Catch ex As Exception
            p_HandleError("In clsActiveLegends.UpdateGroupLegends()", "", ex)
        End Try
        o_Legends.Clear()
        m_Topic = Nothing
        m_Object = Nothing
    End Sub

    ''' <summary>
    ''' Does nothing unless m_Topic is a group legend. When the map still has the legend's group,
    ''' the legend takes the group's current name, mutual exclusion and behaviour (as the map's
    ''' configuration reads them). When the group is gone, the legend is removed, kept or the user
    ''' is asked, as the GroupRemovalPermission option says. Removing a legend takes the legend
    ''' marks off the topic and its marker legends; the topics themselves stay, so this is safe in
    ''' the middle of a marker update walk.
    ''' </summary>
    Friend Sub UpdateGroupLegend(ByVal m_Topic As Topic, ByVal b_SuspendEvents As Boolean)
        Dim e_Type As MmMapMarkerGroupType
        Dim s_Name As String
        Dim m_Group As MapMarkerGroup
        Dim e_Behaviour As enumManagedBehaviour
        Dim b_Remove As Boolean = False

        If Not IsGroupLegend(m_Topic) Then Exit Sub
        Try
            e_Type = f_LegendType(m_Topic)
            s_Name = f_GetAttribute(m_Topic, T_GroupLegendNameAttr)
            m_Group = f_FindGroup(m_Topic.Document, e_Type, s_Name)

            If m_Group IsNot Nothing Then
                e_Behaviour = f_ValidateGroupBehaviour(f_GroupBehaviourFromGroup(m_Group, f_HasCustomConfig(m_Topic.Document)), _
                                                       m_Group.MutuallyExclusive, e_Type)
                s_Name = f_CleanGroupName(m_Group.Name.Trim)
                WriteGroupLegend(m_Topic, e_Type, s_Name, m_Group.MutuallyExclusive, e_Behaviour, b_SuspendEvents)
                p_SetLegendText(m_Topic, s_Name, b_SuspendEvents)
            Else
                Select Case o_Options.GroupRemovalPermission
                    Case enumGroupRemovalPermission.grp_Always
                        b_Remove = True
                    Case enumGroupRemovalPermission.grp_Never
                        b_Remove = False
                    Case Else
                        b_Remove = (f_MessageBox(f_GetMessage(N_MsgRemovePrompt, s_Name), _
                                                 MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes)
                End Select
                If b_Remove Then p_DetachLegend(m_Topic, b_SuspendEvents)
            End If
        Catch ex As Exception
            p_HandleError("In clsActiveLegends.UpdateGroupLegend()", "", ex)
        End Try
        m_Group = Nothing
    End Sub

    ''' <summary>
    ''' Writes the group legend m_Topic (or the group legend above the marker legend m_Topic) back
    ''' to its marker group: the legend's text gives the clean name and, with a suffix, the
    ''' behaviour; otherwise the legend's behaviour attribute. The mutual exclusion comes from the
    ''' legend's attribute. Both are validated for the group type, the group is renamed with the
    ''' behaviour's suffix, the map is marked as custom-configured and the legend is rewritten.
    ''' Returns False when m_Topic is no legend or its group is gone.
    ''' </summary>
    Friend Function ExportActiveLegends(ByVal m_Topic As Topic) As Boolean
        Dim b_Result As Boolean = False
        Dim m_Legend As Topic
        Dim m_Group As MapMarkerGroup
        Dim e_Type As MmMapMarkerGroupType
        Dim s_Text As String
        Dim s_Name As String
        Dim b_IsMutex As Boolean
        Dim e_Behaviour As enumManagedBehaviour
        Dim b_WasReadOnly As Boolean

        m_Legend = f_GroupLegendOf(m_Topic)
        If m_Legend Is Nothing Then Return False

        Try
            e_Type = f_LegendType(m_Legend)
            m_Group = f_FindGroup(m_Legend.Document, e_Type, f_GetAttribute(m_Legend, T_GroupLegendNameAttr))
            If m_Group Is Nothing Then
                f_MessageBox(f_GetMessage(N_MsgGroupMissing, f_GetAttribute(m_Legend, T_GroupLegendNameAttr)), _
                             MsgBoxStyle.Exclamation)
                Return False
            End If

            ' Name and behaviour from the text ("#" only shows the legend and is not part of the name)
            s_Text = m_Legend.Text.Trim
            If s_Text.StartsWith(T_PrefixShowLegend) Then s_Text = s_Text.Substring(T_PrefixShowLegend.Length).Trim
            s_Name = f_CleanGroupName(s_Text)
            If s_Name.Length = 0 Then s_Name = f_CleanGroupName(m_Group.Name.Trim)
            e_Behaviour = f_GroupBehaviourFromName(s_Text, f_LegendBehaviour(m_Legend))

            b_IsMutex = f_ValidateGroupMutex(e_Type, f_GetAttribute(m_Legend, T_GroupLegendMutexAttr) = "1")
            e_Behaviour = f_ValidateGroupBehaviour(e_Behaviour, b_IsMutex, e_Type)

            ' Write to the group; a read-only group is opened for the write
            b_WasReadOnly = m_Group.ReadOnly
            If b_WasReadOnly Then m_Group.ReadOnly = False
            If m_Group.MutuallyExclusive <> b_IsMutex Then m_Group.MutuallyExclusive = b_IsMutex
            m_Group.Name = Commons.f_Format(T_GroupNameTemplate, s_Name, f_BehaviourToSuffix(e_Behaviour))
            If b_WasReadOnly Then m_Group.ReadOnly = True

            ' The map now has its own configuration, as after OK in the configuration dialogue
            If o_Maps IsNot Nothing Then o_Maps.Map(m_Legend.Document).ManagedMarkerSet.HasCustomConfig = True

            WriteGroupLegend(m_Legend, e_Type, s_Name, b_IsMutex, e_Behaviour, True)
            p_SetLegendText(m_Legend, s_Name, True)
            b_Result = True
        Catch ex As Exception
            p_HandleError("In clsActiveLegends.ExportActiveLegends()", "", ex)
            b_Result = False
        End Try
        m_Group = Nothing
        m_Legend = Nothing
        Return b_Result
    End Function
#End Region

#Region "Recognising legends"
    ''' <summary>
    ''' True when m_Topic carries the group legend mark. Any failure reads as False.
    ''' </summary>
    Friend Function IsGroupLegend(ByVal m_Topic As Topic) As Boolean
        Return f_HasAttribute(m_Topic, T_GroupLegendAttr)
    End Function

    ''' <summary>
    ''' The group type of a marker legend as its integer written as text (as clsTopicWrapper
    ''' compares it), or "" when m_Topic is no marker legend.
    ''' </summary>
    Friend Function MarkerLegendTypeAsString(ByVal m_Topic As Topic) As String
        Return f_GetAttribute(m_Topic, T_MarkerLegendAttr).Trim
    End Function
#End Region

#Region "Internal Supporting Methods"
    Private Shared Function f_HasAttribute(ByVal m_Topic As Topic, ByVal s_Attribute As String) As Boolean
        Dim b_Result As Boolean = False
        If m_Topic Is Nothing Then Return False
        Try
            If m_Topic.HasAttributesNamespace(T_AddInNameSpace) Then
                b_Result = m_Topic.Attributes(T_AddInNameSpace).HasAttribute(s_Attribute)
            End If
        Catch ex As Exception
            b_Result = False
        End Try
        Return b_Result
    End Function

    Private Shared Function f_GetAttribute(ByVal m_Topic As Topic, ByVal s_Attribute As String) As String
        Dim s_Result As String = ""
        Try
            If f_HasAttribute(m_Topic, s_Attribute) Then
                s_Result = m_Topic.Attributes(T_AddInNameSpace).GetAttributeValue(s_Attribute)
                If s_Result Is Nothing Then s_Result = ""
            End If
        Catch ex As Exception
            s_Result = ""
        End Try
        Return s_Result
    End Function

    Private Shared Function f_LegendType(ByVal m_Legend As Topic) As MmMapMarkerGroupType
        Dim i_Type As Integer = 0
        Integer.TryParse(f_GetAttribute(m_Legend, T_GroupLegendTypeAttr).Trim, i_Type)
        Return CType(i_Type, MmMapMarkerGroupType)
    End Function

    ''' <summary>
    ''' The behaviour attribute of a group legend; unmanaged when it is missing or not a behaviour.
    ''' </summary>
    Private Shared Function f_LegendBehaviour(ByVal m_Legend As Topic) As enumManagedBehaviour
        Dim i_Behaviour As Integer
        If Integer.TryParse(f_GetAttribute(m_Legend, T_GroupLegendBehaviourAttr).Trim, i_Behaviour) AndAlso _
           [Enum].IsDefined(GetType(enumManagedBehaviour), i_Behaviour) Then
            Return CType(i_Behaviour, enumManagedBehaviour)
        End If
        Return enumManagedBehaviour.mgb_Unmanaged
    End Function

    ''' <summary>
    ''' The group legend m_Topic is, or the group legend above the marker legend m_Topic;
    ''' Nothing for any other topic.
    ''' </summary>
    Private Function f_GroupLegendOf(ByVal m_Topic As Topic) As Topic
        Dim m_Parent As Topic = Nothing
        If m_Topic Is Nothing Then Return Nothing
        If IsGroupLegend(m_Topic) Then Return m_Topic
        If MarkerLegendTypeAsString(m_Topic).Length > 0 Then
            Try
                m_Parent = m_Topic.ParentTopic
            Catch ex As Exception
                m_Parent = Nothing
            End Try
            If m_Parent IsNot Nothing AndAlso IsGroupLegend(m_Parent) Then Return m_Parent
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The map's group of type e_Type whose clean name is s_CleanName (case ignored). When no
    ''' name matches but the map has exactly one group of that type, that group is taken, so a
    ''' legend follows a group renamed in the host.
    ''' </summary>
    Private Shared Function f_FindGroup(ByVal m_Document As Document, ByVal e_Type As MmMapMarkerGroupType, _
                                        ByVal s_CleanName As String) As MapMarkerGroup
        Dim m_Group As MapMarkerGroup
        Dim m_Only As MapMarkerGroup = Nothing
        Dim i_OfType As Integer = 0

        For Each m_Group In m_Document.MapMarkerGroups
            If m_Group.Type = e_Type Then
                If String.Compare(f_CleanGroupName(m_Group.Name.Trim), s_CleanName.Trim, StringComparison.OrdinalIgnoreCase) = 0 Then
                    Return m_Group
                End If
                m_Only = m_Group
                i_OfType += 1
            End If
        Next
        If i_OfType = 1 Then Return m_Only
        Return Nothing
    End Function

    ''' <summary>
    ''' Whether the map's groups are read with their custom settings (name suffixes) or with the
    ''' default configuration, as clsMapMarkerSet.LoadSettingsAndMarkers reads them.
    ''' </summary>
    Private Shared Function f_HasCustomConfig(ByVal m_Document As Document) As Boolean
        If o_Maps Is Nothing Then Return True
        Return o_Maps.Map(m_Document).ManagedMarkerSet.HasCustomConfig
    End Function

    ''' <summary>
    ''' Sets the legend's text to the group name, keeping a leading "#".
    ''' </summary>
    Private Shared Sub p_SetLegendText(ByVal m_Legend As Topic, ByVal s_Name As String, ByVal b_SuspendEvents As Boolean)
        Dim b_Events As Boolean
        Dim s_Text As String = m_Legend.Text.Trim
        If s_Text.StartsWith(T_PrefixShowLegend) Then s_Name = T_PrefixShowLegend & s_Name
        If s_Text <> s_Name Then
            If b_SuspendEvents Then p_SuspendTopicEvents(b_Events)
            Try
                m_Legend.Text = s_Name
            Catch ex As Exception
                p_HandleError("In clsActiveLegends.p_SetLegendText()", s_Name, ex)
            End Try
            If b_SuspendEvents Then p_RestoreTopicEvents(b_Events)
        End If
    End Sub

    ''' <summary>
    ''' Takes the legend marks off a group legend and its marker legends.
    ''' </summary>
    Private Sub p_DetachLegend(ByVal m_Legend As Topic, ByVal b_SuspendEvents As Boolean)
        Dim b_Events As Boolean
        Dim m_SubTopic As Topic
        Dim s_Attribute As String

        If b_SuspendEvents Then p_SuspendTopicEvents(b_Events)
        Try
            For Each m_SubTopic In m_Legend.SubTopics(False)
                If MarkerLegendTypeAsString(m_SubTopic).Length > 0 Then
                    m_SubTopic.Attributes(T_AddInNameSpace).DeleteAttribute(T_MarkerLegendAttr)
                End If
            Next
            For Each s_Attribute In {T_GroupLegendAttr, T_GroupLegendTypeAttr, T_GroupLegendNameAttr, _
                                     T_GroupLegendMutexAttr, T_GroupLegendBehaviourAttr}
                If f_HasAttribute(m_Legend, s_Attribute) Then m_Legend.Attributes(T_AddInNameSpace).DeleteAttribute(s_Attribute)
            Next
        Catch ex As Exception
            p_HandleError("In clsActiveLegends.p_DetachLegend()", "", ex)
        End Try
        If b_SuspendEvents Then p_RestoreTopicEvents(b_Events)
        m_SubTopic = Nothing
    End Sub
#End Region

End Class

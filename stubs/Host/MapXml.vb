' Stand-in for the host application's object model, not the real host: the stand-in's own plain
' XML map format (not the real host's file format). Write and read are exact inverses.

Imports System.Globalization
Imports System.Xml.Linq

Namespace Mindjet.MindManager.Interop

    ''' <summary>Writes a document to the stand-in XML map format and reads it back.</summary>
    Friend Module MapXml

        Private Const T_GroupTypePrefix As String = "mmMapMarkerGroupType"
        Private Const T_StockPrefix As String = "mmStockIcon"

#Region "Write"

        Friend Function f_Write(m_Document As Document) As XDocument
            Dim m_Ids As New Dictionary(Of Topic, String)()
            For Each m_Relationship In m_Document.m__Relationships
                For Each o_End In New Object() {m_Relationship.m__Object1, m_Relationship.m__Object2}
                    Dim m_Topic As Topic = TryCast(o_End, Topic)
                    If m_Topic IsNot Nothing AndAlso Not m_Ids.ContainsKey(m_Topic) Then m_Ids(m_Topic) = "t" & (m_Ids.Count + 1).ToString
                Next
            Next
            Dim x_Map As New XElement("map")
            If m_Document.m__CustomIcons.Count > 0 Then
                x_Map.Add(New XElement("customIcons", m_Document.m__CustomIcons.Select(Function(p) New XElement("customIcon", New XAttribute("signature", p.Key), p.Value))))
            End If
            Dim x_Groups As New XElement("markerGroups")
            For Each m_Group In m_Document.m__MarkerGroups
                x_Groups.Add(f_WriteGroup(m_Group))
            Next
            x_Map.Add(x_Groups)
            x_Map.Add(f_WriteTopic("topic", m_Document.m__CentralTopic, m_Ids))
            For Each m_Topic In m_Document.m__Floating
                x_Map.Add(f_WriteTopic("floating", m_Topic, m_Ids))
            Next
            For Each m_Relationship In m_Document.m__Relationships
                Dim x_Relationship As New XElement("relationship", _
                    New XAttribute("from", m_Ids(CType(m_Relationship.m__Object1, Topic))), _
                    New XAttribute("to", m_Ids(CType(m_Relationship.m__Object2, Topic))))
                For Each m_Topic In m_Relationship.m__Callouts
                    x_Relationship.Add(f_WriteTopic("callout", m_Topic, m_Ids))
                Next
                x_Map.Add(x_Relationship)
            Next
            Return New XDocument(x_Map)
        End Function

        Private Function f_WriteGroup(m_Group As MapMarkerGroup) As XElement
            Dim x_Group As New XElement("group", _
                New XAttribute("name", m_Group.Name), _
                New XAttribute("type", m_Group.Type.ToString.Substring(T_GroupTypePrefix.Length)), _
                New XAttribute("mutuallyExclusive", If(m_Group.MutuallyExclusive, "true", "false")))
            If m_Group.ReadOnly Then x_Group.Add(New XAttribute("readOnly", "true"))
            For Each m_Marker In m_Group
                Dim x_Marker As New XElement("marker", New XAttribute("label", m_Marker.Label))
                If m_Marker.Icon.Type = MmIconType.mmIconTypeCustom Then
                    x_Marker.Add(New XAttribute("customIcon", m_Marker.Icon.CustomIconSignature))
                ElseIf m_Marker.Icon.StockIcon <> MmStockIcon.mmIconNone Then
                    x_Marker.Add(New XAttribute("stockIcon", m_Marker.Icon.StockIcon.ToString.Substring(T_StockPrefix.Length)))
                End If
                If Not m_Marker.Color.IsAutomatic Then x_Marker.Add(New XAttribute("color", f_ColorText(m_Marker.Color.Value)))
                x_Group.Add(x_Marker)
            Next
            Return x_Group
        End Function

        Private Function f_WriteTopic(s_Element As String, m_Topic As Topic, m_Ids As Dictionary(Of Topic, String)) As XElement
            Dim x_Topic As New XElement(s_Element, New XAttribute("text", m_Topic.s__Text))
            If m_Ids.ContainsKey(m_Topic) Then x_Topic.Add(New XAttribute("id", m_Ids(m_Topic)))
            If m_Topic.s__TopicLabel.Length > 0 Then x_Topic.Add(New XAttribute("label", m_Topic.s__TopicLabel))
            If Not m_Topic.m__FillColor.IsAutomatic Then x_Topic.Add(New XAttribute("fillColor", f_ColorText(m_Topic.m__FillColor.Value)))
            If Not m_Topic.m__TextColor.IsAutomatic Then x_Topic.Add(New XAttribute("textColor", f_ColorText(m_Topic.m__TextColor.Value)))
            If m_Topic.b__Filtered Then x_Topic.Add(New XAttribute("filtered", "true"))
            If m_Topic.b__Collapsed Then x_Topic.Add(New XAttribute("collapsed", "true"))
            For Each p In m_Topic.m__Font.m__Set
                x_Topic.Add(New XAttribute(f_FontName(p.Key), If(p.Value, "true", "false")))
            Next
            With m_Topic.m__Task
                If Not .IsEmpty OrElse .e__DurationUnit <> MmDurationUnit.mmDurationUnitDay Then
                    Dim x_Task As New XElement("task")
                    If .e__Priority <> MmTaskPriority.mmTaskPriorityNone Then x_Task.Add(New XAttribute("priority", CInt(.e__Priority)))
                    If .i__Complete >= 0 Then x_Task.Add(New XAttribute("complete", .i__Complete))
                    If .d__StartDate <> Task.d_NullDate Then x_Task.Add(New XAttribute("start", .d__StartDate.ToString("s", CultureInfo.InvariantCulture)))
                    If .d__DueDate <> Task.d_NullDate Then x_Task.Add(New XAttribute("due", .d__DueDate.ToString("s", CultureInfo.InvariantCulture)))
                    If .i__DurationInHours <> 0 Then x_Task.Add(New XAttribute("durationHours", .i__DurationInHours))
                    x_Task.Add(New XAttribute("durationUnit", .e__DurationUnit.ToString.Substring("mmDurationUnit".Length)))
                    If .s__Resources.Length > 0 Then x_Task.Add(New XAttribute("resources", .s__Resources))
                    If .s__Categories.Length > 0 Then x_Task.Add(New XAttribute("categories", .s__Categories))
                    x_Topic.Add(x_Task)
                End If
            End With
            For Each s_Icon In m_Topic.m__Icons.s__Items
                If s_Icon.StartsWith("custom:") Then
                    x_Topic.Add(New XElement("icon", New XAttribute("custom", s_Icon.Substring(7))))
                Else
                    x_Topic.Add(New XElement("icon", New XAttribute("stock", s_Icon.Substring(6 + T_StockPrefix.Length))))
                End If
            Next
            For Each s_Label In m_Topic.m__TextLabels.s__Items
                x_Topic.Add(New XElement("textLabel", s_Label))
            Next
            If m_Topic.m__Notes.s__Text.Length > 0 Then x_Topic.Add(New XElement("notes", m_Topic.m__Notes.s__Text))
            If m_Topic.m__Hyperlink.s__Address.Length > 0 Then x_Topic.Add(New XElement("hyperlink", New XAttribute("address", m_Topic.m__Hyperlink.s__Address)))
            For Each s_Name In m_Topic.m__Attachments.s__Names
                x_Topic.Add(New XElement("attachment", New XAttribute("name", s_Name)))
            Next
            For Each p_Namespace In m_Topic.m__Attributes
                If p_Namespace.Value.Count > 0 Then
                    x_Topic.Add(New XElement("attributes", New XAttribute("namespace", p_Namespace.Key), _
                        p_Namespace.Value.Select(Function(p) New XElement("attribute", New XAttribute("name", p.Key), New XAttribute("value", p.Value)))))
                End If
            Next
            For Each m_Sub In m_Topic.m__SubTopics
                x_Topic.Add(f_WriteTopic("topic", m_Sub, m_Ids))
            Next
            For Each m_Callout In m_Topic.m__Callouts
                x_Topic.Add(f_WriteTopic("callout", m_Callout, m_Ids))
            Next
            If m_Topic.m__Boundary IsNot Nothing Then
                Dim x_Boundary As New XElement("boundary")
                If m_Topic.m__Boundary.m__SummaryTopic IsNot Nothing Then x_Boundary.Add(f_WriteTopic("summary", m_Topic.m__Boundary.m__SummaryTopic, m_Ids))
                x_Topic.Add(x_Boundary)
            End If
            Return x_Topic
        End Function

        Private Function f_ColorText(i_Argb As Integer) As String
            Return "#" & i_Argb.ToString("X8")
        End Function

        Private Function f_FontName(i_Attribute As Integer) As String
            Select Case i_Attribute
                Case 1 : Return "bold"
                Case 2 : Return "italic"
                Case 16 : Return "strikethrough"
                Case Else : Return "underline"
            End Select
        End Function

#End Region

#Region "Read"

        ''' <summary>Fills an emptied document from a map element.</summary>
        Friend Sub p_Read(m_Document As Document, x_Map As XElement)
            Dim m_Ids As New Dictionary(Of String, Topic)()
            For Each x_Icon In x_Map.Elements("customIcons").Elements("customIcon")
                m_Document.m__CustomIcons(CStr(x_Icon.Attribute("signature"))) = x_Icon.Value.Trim
            Next
            For Each x_Group In x_Map.Elements("markerGroups").Elements("group")
                Dim s_Type As String = CStr(x_Group.Attribute("type"))
                Dim e_Type As MmMapMarkerGroupType
                If Integer.TryParse(s_Type, Nothing) Then
                    e_Type = CType(CInt(s_Type), MmMapMarkerGroupType)
                Else
                    e_Type = CType([Enum].Parse(GetType(MmMapMarkerGroupType), T_GroupTypePrefix & s_Type, True), MmMapMarkerGroupType)
                End If
                Dim m_Group As MapMarkerGroup = m_Document.m__MarkerGroups.AddMarkerGroup(CStr(x_Group.Attribute("name")), e_Type)
                If x_Group.Attribute("mutuallyExclusive") IsNot Nothing Then m_Group.MutuallyExclusive = f_Bool(x_Group, "mutuallyExclusive")
                m_Group.ReadOnly = f_Bool(x_Group, "readOnly")
                For Each x_Marker In x_Group.Elements("marker")
                    Dim s_Label As String = If(CStr(x_Marker.Attribute("label")), "")
                    If x_Marker.Attribute("customIcon") IsNot Nothing Then
                        m_Group.AddCustomIconMarker(s_Label, CStr(x_Marker.Attribute("customIcon")))
                    ElseIf x_Marker.Attribute("stockIcon") IsNot Nothing Then
                        m_Group.AddIconMarker(s_Label, f_Stock(CStr(x_Marker.Attribute("stockIcon"))))
                    ElseIf x_Marker.Attribute("color") IsNot Nothing Then
                        m_Group.AddColorMarker(s_Label, f_Color(CStr(x_Marker.Attribute("color"))))
                    Else
                        m_Group.AddTextMarker(s_Label)
                    End If
                Next
            Next
            Dim x_Central As XElement = x_Map.Element("topic")
            m_Document.m__CentralTopic = New Topic(m_Document, Topic.enumKind.Central, "")
            If x_Central IsNot Nothing Then p_ReadTopic(m_Document.m__CentralTopic, x_Central, m_Ids)
            For Each x_Floating In x_Map.Elements("floating")
                Dim m_Topic As New Topic(m_Document, Topic.enumKind.Floating, "")
                m_Document.m__Floating.Add(m_Topic)
                p_ReadTopic(m_Topic, x_Floating, m_Ids)
            Next
            For Each x_Relationship In x_Map.Elements("relationship")
                Dim m_Relationship As New Relationship(m_Document, m_Ids(CStr(x_Relationship.Attribute("from"))), m_Ids(CStr(x_Relationship.Attribute("to"))))
                m_Document.m__Relationships.Add(m_Relationship)
                For Each x_Callout In x_Relationship.Elements("callout")
                    Dim m_Topic As New Topic(m_Document, Topic.enumKind.Callout, "")
                    m_Topic.m__ParentRelationship = m_Relationship
                    m_Relationship.m__Callouts.Add(m_Topic)
                    p_ReadTopic(m_Topic, x_Callout, m_Ids)
                Next
            Next
        End Sub

        Private Sub p_ReadTopic(m_Topic As Topic, x_Topic As XElement, m_Ids As Dictionary(Of String, Topic))
            m_Topic.s__Text = If(CStr(x_Topic.Attribute("text")), "")
            If x_Topic.Attribute("id") IsNot Nothing Then m_Ids(CStr(x_Topic.Attribute("id"))) = m_Topic
            m_Topic.s__TopicLabel = If(CStr(x_Topic.Attribute("label")), "")
            If x_Topic.Attribute("fillColor") IsNot Nothing Then m_Topic.m__FillColor.Value = f_Color(CStr(x_Topic.Attribute("fillColor")))
            If x_Topic.Attribute("textColor") IsNot Nothing Then m_Topic.m__TextColor.Value = f_Color(CStr(x_Topic.Attribute("textColor")))
            m_Topic.b__Filtered = f_Bool(x_Topic, "filtered")
            m_Topic.b__Collapsed = f_Bool(x_Topic, "collapsed")
            For Each i_Attribute In New Integer() {1, 2, 16, 32}
                If x_Topic.Attribute(f_FontName(i_Attribute)) IsNot Nothing Then m_Topic.m__Font.m__Set(i_Attribute) = f_Bool(x_Topic, f_FontName(i_Attribute))
            Next
            Dim x_Task As XElement = x_Topic.Element("task")
            If x_Task IsNot Nothing Then
                With m_Topic.m__Task
                    If x_Task.Attribute("priority") IsNot Nothing Then .e__Priority = CType(CInt(x_Task.Attribute("priority")), MmTaskPriority)
                    If x_Task.Attribute("complete") IsNot Nothing Then .i__Complete = CInt(x_Task.Attribute("complete"))
                    If x_Task.Attribute("start") IsNot Nothing Then .d__StartDate = Date.Parse(CStr(x_Task.Attribute("start")), CultureInfo.InvariantCulture)
                    If x_Task.Attribute("due") IsNot Nothing Then .d__DueDate = Date.Parse(CStr(x_Task.Attribute("due")), CultureInfo.InvariantCulture)
                    If x_Task.Attribute("durationHours") IsNot Nothing Then .i__DurationInHours = CInt(x_Task.Attribute("durationHours"))
                    If x_Task.Attribute("durationUnit") IsNot Nothing Then .e__DurationUnit = CType([Enum].Parse(GetType(MmDurationUnit), "mmDurationUnit" & CStr(x_Task.Attribute("durationUnit")), True), MmDurationUnit)
                    .s__Resources = If(CStr(x_Task.Attribute("resources")), "")
                    .s__Categories = If(CStr(x_Task.Attribute("categories")), "")
                End With
            End If
            For Each x_Icon In x_Topic.Elements("icon")
                If x_Icon.Attribute("custom") IsNot Nothing Then
                    m_Topic.m__Icons.s__Items.Add("custom:" & CStr(x_Icon.Attribute("custom")))
                Else
                    m_Topic.m__Icons.s__Items.Add(Icons.f_StockKey(f_Stock(CStr(x_Icon.Attribute("stock")))))
                End If
            Next
            For Each x_Label In x_Topic.Elements("textLabel")
                m_Topic.m__TextLabels.s__Items.Add(x_Label.Value)
            Next
            m_Topic.m__Notes.s__Text = If(CStr(x_Topic.Element("notes")), "")
            If x_Topic.Element("hyperlink") IsNot Nothing Then m_Topic.m__Hyperlink.s__Address = If(CStr(x_Topic.Element("hyperlink").Attribute("address")), "")
            For Each x_Attachment In x_Topic.Elements("attachment")
                m_Topic.m__Attachments.s__Names.Add(CStr(x_Attachment.Attribute("name")))
            Next
            For Each x_Attributes In x_Topic.Elements("attributes")
                Dim m_Attributes As Attributes_ = m_Topic.Attributes(CStr(x_Attributes.Attribute("namespace")))
                For Each x_Attribute In x_Attributes.Elements("attribute")
                    m_Attributes.SetAttributeValue(CStr(x_Attribute.Attribute("name")), CStr(x_Attribute.Attribute("value")))
                Next
            Next
            For Each x_Child In x_Topic.Elements()
                Select Case x_Child.Name.LocalName
                    Case "topic"
                        Dim m_Sub As New Topic(m_Topic.m__Document, Topic.enumKind.SubTopic, "")
                        m_Sub.m__ParentTopic = m_Topic
                        m_Topic.m__SubTopics.Add(m_Sub)
                        p_ReadTopic(m_Sub, x_Child, m_Ids)
                    Case "callout"
                        Dim m_Callout As New Topic(m_Topic.m__Document, Topic.enumKind.Callout, "")
                        m_Callout.m__ParentTopic = m_Topic
                        m_Topic.m__Callouts.Add(m_Callout)
                        p_ReadTopic(m_Callout, x_Child, m_Ids)
                    Case "boundary"
                        m_Topic.m__Boundary = New Boundary(m_Topic)
                        Dim x_Summary As XElement = x_Child.Element("summary")
                        If x_Summary IsNot Nothing Then
                            Dim m_Summary As New Topic(m_Topic.m__Document, Topic.enumKind.Summary, "")
                            m_Summary.m__ParentBoundary = m_Topic.m__Boundary
                            m_Topic.m__Boundary.m__SummaryTopic = m_Summary
                            p_ReadTopic(m_Summary, x_Summary, m_Ids)
                        End If
                End Select
            Next
        End Sub

        Private Function f_Bool(x_Element As XElement, s_Name As String) As Boolean
            Dim x_Attribute As XAttribute = x_Element.Attribute(s_Name)
            Return x_Attribute IsNot Nothing AndAlso (x_Attribute.Value = "true" OrElse x_Attribute.Value = "1")
        End Function

        Private Function f_Color(s_Text As String) As Integer
            Return Convert.ToInt32(s_Text.TrimStart("#"c), 16)
        End Function

        Private Function f_Stock(s_Name As String) As MmStockIcon
            Return CType([Enum].Parse(GetType(MmStockIcon), T_StockPrefix & s_Name, True), MmStockIcon)
        End Function

#End Region

    End Module

End Namespace

' Stand-in for the host application's object model, not the real host: document objects (topics,
' boundaries, relationships) and what a topic carries (task, icons, text labels, colours, font,
' notes, hyperlink, attachments, namespaced attributes).

Imports System.IO

Namespace Mindjet.MindManager.Interop

    ''' <summary>Base of the objects in a map: topics, boundaries and relationships.</summary>
    Public MustInherit Class DocumentObject

        Friend ReadOnly m__Document As Document

        Friend Sub New(m_Document As Document)
            m__Document = m_Document
        End Sub

        Public MustOverride ReadOnly Property Type As MmDocumentObjectType

        Public ReadOnly Property Document As Document
            Get
                Return m__Document
            End Get
        End Property

    End Class

    ''' <summary>A topic: central, subtopic, floating, callout or summary topic.</summary>
    Public Class Topic
        Inherits DocumentObject

        Friend Enum enumKind
            Central
            SubTopic
            Floating
            Callout
            Summary
        End Enum

        Friend ReadOnly e__Kind As enumKind
        Friend m__ParentTopic As Topic = Nothing
        Friend m__ParentRelationship As Relationship = Nothing
        Friend m__ParentBoundary As Boundary = Nothing
        Friend ReadOnly m__SubTopics As New List(Of Topic)()
        Friend ReadOnly m__Callouts As New List(Of Topic)()
        Friend m__Boundary As Boundary = Nothing
        Friend b__IsValid As Boolean = True
        Friend s__Text As String
        Friend ReadOnly m__Task As Task
        Friend ReadOnly m__Icons As Icons
        Friend ReadOnly m__TextLabels As TextLabels
        Friend ReadOnly m__FillColor As Color_
        Friend ReadOnly m__TextColor As Color_
        Friend ReadOnly m__Font As New Font_()
        Friend ReadOnly m__Notes As New Notes_()
        Friend ReadOnly m__Hyperlink As New Hyperlink_()
        Friend ReadOnly m__Attachments As New Attachments_()
        ''' <summary>Namespace -> (name -> value), in insertion order.</summary>
        Friend ReadOnly m__Attributes As New Dictionary(Of String, Dictionary(Of String, String))()
        Friend b__Filtered As Boolean = False
        Friend b__Collapsed As Boolean = False
        Friend s__TopicLabel As String = ""

        Friend Sub New(m_Document As Document, e_Kind As enumKind, s_Text As String)
            MyBase.New(m_Document)
            e__Kind = e_Kind
            s__Text = s_Text
            m__Task = New Task(Me)
            m__Icons = New Icons(Me)
            m__TextLabels = New TextLabels(Me)
            m__FillColor = New Color_(Me)
            m__TextColor = New Color_(Me)
        End Sub

        Public Overrides ReadOnly Property Type As MmDocumentObjectType
            Get
                Return MmDocumentObjectType.mmDocumentObjectTopic
            End Get
        End Property

        ''' <summary>Runs a change with ObjectModified raised before and after it.</summary>
        Friend Sub p_Modify(a_Change As Action)
            m__Document.p_Raise(MmEventFlag.mmEventFlagObjectModified, MmEventTime.mmEventTimeBefore, Me)
            a_Change()
            m__Document.p_Raise(MmEventFlag.mmEventFlagObjectModified, MmEventTime.mmEventTimeAfter, Me)
        End Sub

        Friend Sub p_AddTree(m_List As List(Of Topic))
            m_List.Add(Me)
            For Each m_Topic In m__SubTopics
                m_Topic.p_AddTree(m_List)
            Next
            For Each m_Topic In m__Callouts
                m_Topic.p_AddTree(m_List)
            Next
            If m__Boundary IsNot Nothing AndAlso m__Boundary.m__SummaryTopic IsNot Nothing Then m__Boundary.m__SummaryTopic.p_AddTree(m_List)
        End Sub

        Public Property Text As String
            Get
                Return s__Text
            End Get
            Set(value As String)
                p_Modify(Sub() s__Text = value)
            End Set
        End Property

        Public ReadOnly Property Task As Task
            Get
                Return m__Task
            End Get
        End Property

        Public ReadOnly Property Icons(Optional includeAutomatic As Boolean = False) As Icons
            Get
                Return m__Icons
            End Get
        End Property

        Public ReadOnly Property TextLabels As TextLabels
            Get
                Return m__TextLabels
            End Get
        End Property

        Public ReadOnly Property FillColor As Color_
            Get
                Return m__FillColor
            End Get
        End Property

        Public ReadOnly Property TextColor As Color_
            Get
                Return m__TextColor
            End Get
        End Property

        Public ReadOnly Property Font As Font_
            Get
                Return m__Font
            End Get
        End Property

        Public ReadOnly Property Frame As Frame_
            Get
                Return New Frame_()
            End Get
        End Property

        Public ReadOnly Property Notes As Notes_
            Get
                Return m__Notes
            End Get
        End Property

        Public ReadOnly Property HasHyperlink As Boolean
            Get
                Return m__Hyperlink.s__Address.Length > 0
            End Get
        End Property

        Public ReadOnly Property Hyperlink As Hyperlink_
            Get
                Return m__Hyperlink
            End Get
        End Property

        Public ReadOnly Property Attachments As Attachments_
            Get
                Return m__Attachments
            End Get
        End Property

        Public ReadOnly Property ReviewComments As ReviewComments_
            Get
                Return New ReviewComments_()
            End Get
        End Property

        Public ReadOnly Property BusinessTopic As BusinessTopic_
            Get
                Return New BusinessTopic_()
            End Get
        End Property

        Public ReadOnly Property Attributes(namespaceUri As String) As Attributes_
            Get
                Return New Attributes_(Me, namespaceUri)
            End Get
        End Property

        Public Function HasAttributesNamespace(namespaceUri As String) As Boolean
            Return m__Attributes.ContainsKey(namespaceUri) AndAlso m__Attributes(namespaceUri).Count > 0
        End Function

        Public Function ContainsControlStripType(uri As String) As Boolean
            ' In this stub the answer is always False, whatever the uri, while in the host it
            ' reports whether the topic carries a control strip of that type.
            Return False
        End Function

        Public Property Filtered As Boolean
            Get
                Return b__Filtered
            End Get
            Set(value As Boolean)
                If value <> b__Filtered Then p_Modify(Sub() b__Filtered = value)
            End Set
        End Property

        ''' <summary>Visible when neither it nor any topic above it is filtered.</summary>
        Public ReadOnly Property IsVisible As Boolean
            Get
                Dim m_Topic As Topic = Me
                Do While m_Topic IsNot Nothing
                    If m_Topic.b__Filtered Then Return False
                    m_Topic = m_Topic.p_Owner
                Loop
                Return True
            End Get
        End Property

        Public ReadOnly Property Collapsed As Boolean
            Get
                Return b__Collapsed
            End Get
        End Property

        Public ReadOnly Property TopicLabel As String
            Get
                Return s__TopicLabel
            End Get
        End Property

        Public ReadOnly Property HasImage As Boolean
            Get
                ' Always False in this stub, so no topic here has an image, while the host reports
                ' whether the topic shows one.
                Return False
            End Get
        End Property

        Public ReadOnly Property HasTopicBookmark As Boolean
            Get
                ' Always False in this stub, while the host reports whether a topic bookmark is
                ' set on the topic.
                Return False
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return b__IsValid
            End Get
        End Property

        Public ReadOnly Property IsCentralTopic As Boolean
            Get
                Return e__Kind = enumKind.Central
            End Get
        End Property

        Public ReadOnly Property IsMainTopic As Boolean
            Get
                Return e__Kind = enumKind.SubTopic AndAlso m__ParentTopic IsNot Nothing AndAlso m__ParentTopic.IsCentralTopic
            End Get
        End Property

        Public ReadOnly Property IsFloatingTopic As Boolean
            Get
                Return e__Kind = enumKind.Floating
            End Get
        End Property

        Public ReadOnly Property IsCalloutTopic As Boolean
            Get
                Return e__Kind = enumKind.Callout
            End Get
        End Property

        Public ReadOnly Property IsSummaryTopic As Boolean
            Get
                Return e__Kind = enumKind.Summary
            End Get
        End Property

        ''' <summary>Central topic 0, main and floating topics 1, and one more per level below.</summary>
        Public ReadOnly Property Level As Integer
            Get
                If e__Kind = enumKind.Central Then Return 0
                Dim m_Owner As Topic = p_Owner
                Return If(m_Owner Is Nothing, 1, m_Owner.Level + 1)
            End Get
        End Property

        ''' <summary>The topic above: parent, boundary owner, or the central topic for floating topics and relationship callouts.</summary>
        Friend ReadOnly Property p_Owner As Topic
            Get
                If m__ParentTopic IsNot Nothing Then Return m__ParentTopic
                If m__ParentBoundary IsNot Nothing Then Return m__ParentBoundary.m__Topic
                If e__Kind = enumKind.Central Then Return Nothing
                Return m__Document.m__CentralTopic
            End Get
        End Property

        Public ReadOnly Property ParentTopic As Topic
            Get
                Return m__ParentTopic
            End Get
        End Property

        Public ReadOnly Property ParentBoundary As Boundary
            Get
                Return m__ParentBoundary
            End Get
        End Property

        Public ReadOnly Property ParentRelationship As Relationship
            Get
                Return m__ParentRelationship
            End Get
        End Property

        Public ReadOnly Property SubTopics(includeSubFloats As Boolean) As Topics_
            Get
                Return New Topics_(m__SubTopics)
            End Get
        End Property

        Public ReadOnly Property CalloutTopics(includeSubFloats As Boolean) As Topics_
            Get
                Return New Topics_(m__Callouts)
            End Get
        End Property

        Public ReadOnly Property HasBoundary As Boolean
            Get
                Return m__Boundary IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property Boundary As Boundary
            Get
                Return m__Boundary
            End Get
        End Property

        Public ReadOnly Property Relationships(includeAll As Boolean) As Relationships_
            Get
                Return New Relationships_(m__Document.m__Relationships.Where(Function(r) r.m__Object1 Is Me OrElse r.m__Object2 Is Me))
            End Get
        End Property

        ''' <summary>Adds a subtopic at the end and raises ObjectAdded (after).</summary>
        Public Function AddSubTopic(text As String) As Topic
            Dim m_Topic As New Topic(m__Document, enumKind.SubTopic, text)
            m_Topic.m__ParentTopic = Me
            m__SubTopics.Add(m_Topic)
            m__Document.p_Raise(MmEventFlag.mmEventFlagObjectAdded, MmEventTime.mmEventTimeAfter, m_Topic)
            Return m_Topic
        End Function

        ''' <summary>Raises ObjectDeleted (before), then removes the topic, its subtree and the relationships that touch it.</summary>
        Public Sub Delete()
            If e__Kind = enumKind.Central Then Throw New InvalidOperationException("The central topic cannot be deleted.")
            If Not b__IsValid Then Exit Sub
            m__Document.p_Raise(MmEventFlag.mmEventFlagObjectDeleted, MmEventTime.mmEventTimeBefore, Me)
            Dim m_Tree As New List(Of Topic)()
            p_AddTree(m_Tree)
            If m__ParentTopic IsNot Nothing Then
                m__ParentTopic.m__SubTopics.Remove(Me)
                m__ParentTopic.m__Callouts.Remove(Me)
            End If
            If m__ParentRelationship IsNot Nothing Then m__ParentRelationship.m__Callouts.Remove(Me)
            If m__ParentBoundary IsNot Nothing Then m__ParentBoundary.m__SummaryTopic = Nothing
            m__Document.m__Floating.Remove(Me)
            m__Document.m__Relationships.RemoveAll(Function(r) m_Tree.Contains(TryCast(r.m__Object1, Topic)) OrElse m_Tree.Contains(TryCast(r.m__Object2, Topic)))
            For Each m_Topic In m_Tree
                m_Topic.b__IsValid = False
                m__Document.Selection.p_Remove(m_Topic)
            Next
        End Sub

        Public ReadOnly Property Selected As Boolean
            Get
                Return m__Document.Selection.p_Contains(Me)
            End Get
        End Property

        Public Sub SelectOnly()
            m__Document.Selection.Set(New Topic() {Me})
        End Sub

        Public Sub Focus()
            ' Focus here only selects the topic alone, through SelectOnly, and moves no view,
            ' while the host also brings the topic into focus in the map window.
            SelectOnly()
        End Sub

        ''' <summary>
        ''' Empty body in this stub, so the view does not move, while the host scrolls the map so
        ''' that the topic is centred.
        ''' </summary>
        Public Sub CenterInView()
        End Sub

        ''' <summary>
        ''' Empty body in this stub, while the host scrolls the map just enough to bring the topic
        ''' into view.
        ''' </summary>
        Public Sub SnapIntoView()
        End Sub

        ''' <summary>
        ''' Empty body in this stub, so the level argument is ignored and no topic is collapsed or
        ''' expanded, while the host shows the map down to that level.
        ''' </summary>
        Public Sub SetLevelOfDetail(level As Integer)
        End Sub

    End Class

    ''' <summary>A topic's task fields; none is read-only in the stand-in.</summary>
    Public Class Task

        Private ReadOnly m__Topic As Topic
        Friend Shared ReadOnly d_NullDate As New Date(1899, 12, 30)
        Friend e__Priority As MmTaskPriority = MmTaskPriority.mmTaskPriorityNone
        Friend i__Complete As Integer = -1
        Friend d__StartDate As Date = d_NullDate
        Friend d__DueDate As Date = d_NullDate
        Friend i__DurationInHours As Integer = 0
        Friend e__DurationUnit As MmDurationUnit = MmDurationUnit.mmDurationUnitDay
        Friend s__Resources As String = ""
        Friend s__Categories As String = ""

        Friend Sub New(m_Topic As Topic)
            m__Topic = m_Topic
        End Sub

        Public Property Priority As MmTaskPriority
            Get
                Return e__Priority
            End Get
            Set(value As MmTaskPriority)
                m__Topic.p_Modify(Sub() e__Priority = value)
            End Set
        End Property

        ''' <summary>Percent complete, -1 when the topic is not a task.</summary>
        Public Property Complete As Integer
            Get
                Return i__Complete
            End Get
            Set(value As Integer)
                m__Topic.p_Modify(Sub() i__Complete = value)
            End Set
        End Property

        Public Property StartDate As Date
            Get
                Return d__StartDate
            End Get
            Set(value As Date)
                m__Topic.p_Modify(Sub() d__StartDate = value)
            End Set
        End Property

        Public Property DueDate As Date
            Get
                Return d__DueDate
            End Get
            Set(value As Date)
                m__Topic.p_Modify(Sub() d__DueDate = value)
            End Set
        End Property

        Public Property DurationInHours As Integer
            Get
                Return i__DurationInHours
            End Get
            Set(value As Integer)
                m__Topic.p_Modify(Sub() i__DurationInHours = value)
            End Set
        End Property

        Public ReadOnly Property DurationUnit As MmDurationUnit
            Get
                Return e__DurationUnit
            End Get
        End Property

        ''' <summary>The duration in whole units: a day is 8 hours, a week 40, a month 160.</summary>
        Public Function GetDuration(unit As MmDurationUnit) As Integer
            Select Case unit
                Case MmDurationUnit.mmDurationUnitDay : Return i__DurationInHours \ 8
                Case MmDurationUnit.mmDurationUnitWeek : Return i__DurationInHours \ 40
                Case MmDurationUnit.mmDurationUnitMonth : Return i__DurationInHours \ 160
                Case Else : Return i__DurationInHours
            End Select
        End Function

        Public Property Resources As String
            Get
                Return s__Resources
            End Get
            Set(value As String)
                m__Topic.p_Modify(Sub() s__Resources = If(value, ""))
            End Set
        End Property

        Public Property Categories As String
            Get
                Return s__Categories
            End Get
            Set(value As String)
                m__Topic.p_Modify(Sub() s__Categories = If(value, ""))
            End Set
        End Property

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return e__Priority = MmTaskPriority.mmTaskPriorityNone AndAlso i__Complete < 0 AndAlso d__StartDate = d_NullDate _
                    AndAlso d__DueDate = d_NullDate AndAlso i__DurationInHours = 0 AndAlso s__Resources.Length = 0 AndAlso s__Categories.Length = 0
            End Get
        End Property

        Public ReadOnly Property PriorityReadOnly As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property CompleteReadOnly As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property StartDateReadOnly As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property DueDateReadOnly As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property DurationReadOnly As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property ResourcesReadOnly As Boolean
            Get
                Return False
            End Get
        End Property

    End Class

    ''' <summary>A topic's icons: stock icons and custom icons (by signature), in order.</summary>
    Public Class Icons

        Private ReadOnly m__Topic As Topic
        ''' <summary>Each entry is "stock:&lt;MmStockIcon name&gt;" or "custom:&lt;signature&gt;".</summary>
        Friend ReadOnly s__Items As New List(Of String)()

        Friend Sub New(m_Topic As Topic)
            m__Topic = m_Topic
        End Sub

        Friend Shared Function f_StockKey(e_Icon As MmStockIcon) As String
            Return "stock:" & e_Icon.ToString
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return s__Items.Count
            End Get
        End Property

        Public Sub AddStockIcon(icon As MmStockIcon, arg As Boolean)
            If Not ContainsStockIcon(icon) Then m__Topic.p_Modify(Sub() s__Items.Add(f_StockKey(icon)))
        End Sub

        ''' <summary>Adds the image file as a custom icon (kept in the map as PNG; signature from its PNG bytes).</summary>
        Public Sub AddCustomIcon(path As String, arg As Boolean)
            Dim b_Png As Byte() = f_ToPng(File.ReadAllBytes(path))
            Dim s_Sig As String = Utilities_.f_Signature(b_Png)
            m__Topic.m__Document.m__CustomIcons(s_Sig) = Convert.ToBase64String(b_Png)
            If Not ContainsCustomIcon(s_Sig) Then m__Topic.p_Modify(Sub() s__Items.Add("custom:" & s_Sig))
        End Sub

        Public Function ContainsStockIcon(icon As MmStockIcon) As Boolean
            Return s__Items.Contains(f_StockKey(icon))
        End Function

        Public Function ContainsCustomIcon(signature As String) As Boolean
            Return s__Items.Contains("custom:" & signature)
        End Function

        Public Sub RemoveStockIcon(icon As MmStockIcon)
            If ContainsStockIcon(icon) Then m__Topic.p_Modify(Sub() s__Items.Remove(f_StockKey(icon)))
        End Sub

        Public Sub RemoveCustomIcon(signature As String)
            If ContainsCustomIcon(signature) Then m__Topic.p_Modify(Sub() s__Items.Remove("custom:" & signature))
        End Sub

        Public Function GetCustomIcon(signature As String) As CustomIcon_
            Dim s_Data As String = Nothing
            If Not m__Topic.m__Document.m__CustomIcons.TryGetValue(signature, s_Data) Then
                Throw New ArgumentException("No custom icon with signature " & signature)
            End If
            Return New CustomIcon_(Convert.FromBase64String(s_Data))
        End Function

        Friend Shared Function f_ToPng(b_Data As Byte()) As Byte()
            If b_Data.Length > 8 AndAlso b_Data(0) = &H89 AndAlso b_Data(1) = &H50 AndAlso b_Data(2) = &H4E AndAlso b_Data(3) = &H47 Then Return b_Data
            Using o_In As New MemoryStream(b_Data), o_Image = System.Drawing.Image.FromStream(o_In), o_Out As New MemoryStream()
                o_Image.Save(o_Out, System.Drawing.Imaging.ImageFormat.Png)
                Return o_Out.ToArray()
            End Using
        End Function

    End Class

    ''' <summary>A custom icon image of the map.</summary>
    Public Class CustomIcon_

        Private ReadOnly b__Png As Byte()

        Friend Sub New(b_Png As Byte())
            b__Png = b_Png
        End Sub

        ''' <summary>Writes the icon as a PNG file.</summary>
        Public Sub Save(path As String, graphicType As MmGraphicType)
            ' The graphicType argument is ignored in this stub, and the stored PNG bytes are
            ' always written, while the host saves the icon in the requested graphic format.
            File.WriteAllBytes(path, b__Png)
        End Sub

    End Class

    ''' <summary>A topic's text labels.</summary>
    Public Class TextLabels

        Private ReadOnly m__Topic As Topic
        Friend ReadOnly s__Items As New List(Of String)()

        Friend Sub New(m_Topic As Topic)
            m__Topic = m_Topic
        End Sub

        Public Function ContainsTextLabel(label As String) As Boolean
            Return s__Items.Contains(label)
        End Function

        Public Sub AddTextLabel(label As String, arg As Boolean)
            If Not ContainsTextLabel(label) Then m__Topic.p_Modify(Sub() s__Items.Add(label))
        End Sub

        Public Sub RemoveTextLabel(label As String)
            If ContainsTextLabel(label) Then m__Topic.p_Modify(Sub() s__Items.Remove(label))
        End Sub

    End Class

    ''' <summary>A colour (ARGB) that may be automatic; a topic's colour raises ObjectModified when changed.</summary>
    Public Class Color_

        Private ReadOnly m__Topic As Topic
        Friend i__Value As Integer = 0
        Friend b__IsAutomatic As Boolean = True

        Friend Sub New(m_Topic As Topic)
            m__Topic = m_Topic
        End Sub

        Friend Sub New(i_Value As Integer, b_IsAutomatic As Boolean)
            i__Value = i_Value
            b__IsAutomatic = b_IsAutomatic
        End Sub

        Public Property Value As Integer
            Get
                Return i__Value
            End Get
            Set(value As Integer)
                p_Change(Sub()
                             i__Value = value
                             b__IsAutomatic = False
                         End Sub)
            End Set
        End Property

        Public ReadOnly Property IsAutomatic As Boolean
            Get
                Return b__IsAutomatic
            End Get
        End Property

        Public Sub SetAutomatic()
            p_Change(Sub()
                         b__IsAutomatic = True
                         i__Value = 0
                     End Sub)
        End Sub

        Private Sub p_Change(a_Change As Action)
            If m__Topic Is Nothing Then a_Change() Else m__Topic.p_Modify(a_Change)
        End Sub

    End Class

    ''' <summary>Font attributes; an attribute not set in the map is automatic.</summary>
    Public Class Font_

        ''' <summary>Set attributes by number: 1 bold, 2 italic, 16 strikethrough, 32 underline.</summary>
        Friend ReadOnly m__Set As New Dictionary(Of Integer, Boolean)()

        Private Function f_Get(i_Attribute As Integer) As Boolean
            Dim b_Value As Boolean = False
            m__Set.TryGetValue(i_Attribute, b_Value)
            Return b_Value
        End Function

        Public Function IsAttributeAutomatic(attribute As Integer) As Boolean
            Return Not m__Set.ContainsKey(attribute)
        End Function

        Public ReadOnly Property Bold As Boolean
            Get
                Return f_Get(1)
            End Get
        End Property

        Public ReadOnly Property Italic As Boolean
            Get
                Return f_Get(2)
            End Get
        End Property

        Public ReadOnly Property Strikethrough As Boolean
            Get
                Return f_Get(16)
            End Get
        End Property

        Public ReadOnly Property Underline As Boolean
            Get
                Return f_Get(32)
            End Get
        End Property

    End Class

    ''' <summary>A topic frame: stand-in topics have none visible.</summary>
    Public Class Frame_

        Public ReadOnly Property IsValid As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property Visible As Boolean
            Get
                Return False
            End Get
        End Property

    End Class

    Public Class Notes_

        Friend s__Text As String = ""

        Public ReadOnly Property Text As String
            Get
                Return s__Text
            End Get
        End Property

    End Class

    Public Class Hyperlink_

        Friend s__Address As String = ""

        Public ReadOnly Property Address As String
            Get
                Return s__Address
            End Get
        End Property

    End Class

    ''' <summary>A topic's attachments (file names).</summary>
    Public Class Attachments_

        Friend ReadOnly s__Names As New List(Of String)()

        Public ReadOnly Property Count As Integer
            Get
                Return s__Names.Count
            End Get
        End Property

    End Class

    Public Class ReviewComments_

        Public ReadOnly Property Count As Integer
            Get
                Return 0
            End Get
        End Property

    End Class

    Public Class BusinessTopic_

        Public ReadOnly Property BusinessTypeUri As String
            Get
                Return ""
            End Get
        End Property

    End Class

    ''' <summary>A topic's attributes in one namespace.</summary>
    Public Class Attributes_

        Private ReadOnly m__Topic As Topic
        Private ReadOnly s__Namespace As String

        Friend Sub New(m_Topic As Topic, s_Namespace As String)
            m__Topic = m_Topic
            s__Namespace = s_Namespace
        End Sub

        Private Function f_Values(b_Create As Boolean) As Dictionary(Of String, String)
            Dim m_Values As Dictionary(Of String, String) = Nothing
            If Not m__Topic.m__Attributes.TryGetValue(s__Namespace, m_Values) AndAlso b_Create Then
                m_Values = New Dictionary(Of String, String)()
                m__Topic.m__Attributes(s__Namespace) = m_Values
            End If
            Return m_Values
        End Function

        Public Function HasAttribute(name As String) As Boolean
            Dim m_Values = f_Values(False)
            Return m_Values IsNot Nothing AndAlso m_Values.ContainsKey(name)
        End Function

        ''' <summary>The value, or "" when the attribute does not exist.</summary>
        Public Function GetAttributeValue(name As String) As String
            Dim s_Value As String = Nothing
            Dim m_Values = f_Values(False)
            If m_Values IsNot Nothing AndAlso m_Values.TryGetValue(name, s_Value) Then Return s_Value
            Return ""
        End Function

        Public Sub SetAttributeValue(name As String, value As String)
            f_Values(True)(name) = If(value, "")
        End Sub

        Public Sub DeleteAttribute(name As String)
            Dim m_Values = f_Values(False)
            If m_Values IsNot Nothing Then m_Values.Remove(name)
        End Sub

    End Class

    ''' <summary>A boundary around a topic's subtree, with an optional summary topic.</summary>
    Public Class Boundary
        Inherits DocumentObject

        Friend ReadOnly m__Topic As Topic
        Friend m__SummaryTopic As Topic = Nothing

        Friend Sub New(m_Topic As Topic)
            MyBase.New(m_Topic.m__Document)
            m__Topic = m_Topic
        End Sub

        Public Overrides ReadOnly Property Type As MmDocumentObjectType
            Get
                Return MmDocumentObjectType.mmDocumentObjectBoundary
            End Get
        End Property

        Public ReadOnly Property Topic As Topic
            Get
                Return m__Topic
            End Get
        End Property

        Public ReadOnly Property HasSummaryTopic As Boolean
            Get
                Return m__SummaryTopic IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property SummaryTopic As Topic
            Get
                Return m__SummaryTopic
            End Get
        End Property

    End Class

    ''' <summary>A relationship between two topics, with its callout topics.</summary>
    Public Class Relationship
        Inherits DocumentObject

        Friend m__Object1 As Object
        Friend m__Object2 As Object
        Friend ReadOnly m__Callouts As New List(Of Topic)()

        Friend Sub New(m_Document As Document, o_Object1 As Object, o_Object2 As Object)
            MyBase.New(m_Document)
            m__Object1 = o_Object1
            m__Object2 = o_Object2
        End Sub

        Public Overrides ReadOnly Property Type As MmDocumentObjectType
            Get
                Return MmDocumentObjectType.mmDocumentObjectRelationship
            End Get
        End Property

        Public ReadOnly Property ConnectedObject1 As Object
            Get
                Return m__Object1
            End Get
        End Property

        Public ReadOnly Property ConnectedObject2 As Object
            Get
                Return m__Object2
            End Get
        End Property

        Public ReadOnly Property CalloutTopics(includeSubFloats As Boolean) As Topics_
            Get
                Return New Topics_(m__Callouts)
            End Get
        End Property

    End Class

    Public Class Relationships_
        Inherits HostCountedList_(Of Relationship)

        Friend Sub New(m_Items As IEnumerable(Of Relationship))
            MyBase.New(New List(Of Relationship)(m_Items), b_Live:=True)
        End Sub

    End Class

End Namespace

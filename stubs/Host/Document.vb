' Stand-in for the host application's object model, not the real host: a map document with its
' topics, relationships, marker groups, selection, ranges, transactions and undo.

Imports System.Xml.Linq

Namespace Mindjet.MindManager.Interop

    ''' <summary>A map document held in memory; saved and opened in the stand-in's XML format.</summary>
    Public Class Document

        Private ReadOnly m__Application As Application
        Private ReadOnly s__Name As String
        Private s__FullName As String = ""
        Private b__IsValid As Boolean = True
        Private ReadOnly m__Selection As Selection_
        Private ReadOnly m__External As New ExternalDocument_()
        Private ReadOnly m__Window As New Window_()
        Private ReadOnly m__Undo As New Stack(Of XElement)()
        Friend m__CentralTopic As Topic
        Friend ReadOnly m__Floating As New List(Of Topic)()
        Friend ReadOnly m__Relationships As New List(Of Relationship)()
        Friend m__MarkerGroups As MapMarkerGroups
        ''' <summary>Custom icon images by signature, as base64 PNG.</summary>
        Friend ReadOnly m__CustomIcons As New Dictionary(Of String, String)()
        ''' <summary>While True (loading, undo) no events are raised.</summary>
        Friend b__Quiet As Boolean = False

        Friend Sub New(m_Application As Application, s_Name As String)
            m__Application = m_Application
            s__Name = s_Name
            m__Selection = New Selection_(Me)
            m__MarkerGroups = New MapMarkerGroups(Me)
            m__CentralTopic = New Topic(Me, Topic.enumKind.Central, "Central Topic")
        End Sub

        Friend ReadOnly Property Application As Application
            Get
                Return m__Application
            End Get
        End Property

        Public ReadOnly Property CentralTopic As Topic
            Get
                Return m__CentralTopic
            End Get
        End Property

        Public ReadOnly Property ExternalDocument As ExternalDocument_
            Get
                Return m__External
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return b__IsValid
            End Get
        End Property

        Public ReadOnly Property MapMarkerGroups As MapMarkerGroups
            Get
                Return m__MarkerGroups
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return s__Name
            End Get
        End Property

        ''' <summary>The file the map was opened from or last saved to; "" when never saved.</summary>
        Public ReadOnly Property FullName As String
            Get
                Return s__FullName
            End Get
        End Property

        Public ReadOnly Property Type As MmDocumentType
            Get
                If s__FullName.EndsWith(".mmat", StringComparison.OrdinalIgnoreCase) Then Return MmDocumentType.mmDocTypeTemplate
                Return MmDocumentType.mmDocTypeMap
            End Get
        End Property

        ''' <summary>
        ''' This stub always reports the 2D map view, whereas the host reports whichever view mode
        ''' the document window is actually showing.
        ''' </summary>
        Public ReadOnly Property ActiveViewMode As MmViewMode
            Get
                Return MmViewMode.mmViewMode2DMap
            End Get
        End Property

        Public ReadOnly Property Window As Window_
            Get
                Return m__Window
            End Get
        End Property

        Public ReadOnly Property Selection As Selection_
            Get
                Return m__Selection
            End Get
        End Property

        ''' <summary>
        ''' includeSubFloats is ignored in this stub, which returns only the top-level floating
        ''' topics held in m__Floating; the host can also include floating topics nested below
        ''' others.
        ''' </summary>
        Public ReadOnly Property FloatingTopics(includeSubFloats As Boolean) As Topics_
            Get
                Return New Topics_(m__Floating)
            End Get
        End Property

        ''' <summary>All topics (map order: central tree, floating trees, relationship callouts) or all relationships.</summary>
        Public ReadOnly Property Range(rangeType As MmRange, Optional arg As Boolean = False) As Range_
            Get
                Dim m_Items As New List(Of DocumentObject)()
                If rangeType = MmRange.mmRangeAllRelationships Then
                    m_Items.AddRange(m__Relationships)
                Else
                    m_Items.AddRange(p_AllTopics())
                End If
                Return New Range_(m_Items)
            End Get
        End Property

        Public Function NewTransaction(name As String) As Transaction
            Return New Transaction(Me, name)
        End Function

        Public Sub SaveAs(path As String)
            s__FullName = System.IO.Path.GetFullPath(path)
            ' Saving writes this stub's own XML format, not the host's map file format, so a file
            ' saved here opens only through Documents.Open of this stub.
            MapXml.f_Write(Me).Save(s__FullName)
        End Sub

        Public Sub Save()
            If s__FullName.Length = 0 Then Throw New InvalidOperationException("The map has never been saved.")
            SaveAs(s__FullName)
        End Sub

        ''' <summary>Raises DocumentClosed (before), then removes the document; another one becomes active.</summary>
        Public Sub Close()
            If Not b__IsValid Then Exit Sub
            m__Application.p_Raise(MmEventFlag.mmEventFlagDocumentClosed, MmEventTime.mmEventTimeBefore, Me)
            m__Application.p_Raise(MmEventFlag.mmEventFlagDocumentClosed, MmEventTime.mmEventTimeAfter, Me)
            b__IsValid = False
            For Each m_Topic In p_AllTopics()
                m_Topic.b__IsValid = False
            Next
            m__Application.p_Closed(Me)
        End Sub

        ''' <summary>Makes this the active document and raises DocumentActivated.</summary>
        Public Sub Activate()
            m__Application.p_Activate(Me)
        End Sub

        ''' <summary>Undoes the last transaction as one step; False when there is none.</summary>
        Public Function Undo() As Boolean
            If m__Undo.Count = 0 Then Return False
            p_Load(m__Undo.Pop())
            m__Selection.Set(New Topic() {})
            Return True
        End Function

        Friend Sub p_PushUndo(x_Snapshot As XElement)
            m__Undo.Push(x_Snapshot)
        End Sub

        Friend Sub p_SetFullName(s_FullName As String)
            s__FullName = s_FullName
        End Sub

        ''' <summary>Replaces the whole content with the map in x_Map, quietly.</summary>
        Friend Sub p_Load(x_Map As XElement)
            Dim b_Quiet As Boolean = b__Quiet
            b__Quiet = True
            Try
                For Each m_Topic In p_AllTopics()
                    m_Topic.b__IsValid = False
                Next
                m__Floating.Clear()
                m__Relationships.Clear()
                m__CustomIcons.Clear()
                m__MarkerGroups = New MapMarkerGroups(Me)
                m__Selection.p_Clear()
                MapXml.p_Read(Me, x_Map)
            Finally
                b__Quiet = b_Quiet
            End Try
        End Sub

        ''' <summary>The groups a new map starts with: the mandatory types.</summary>
        Friend Sub p_SetDefaultGroups()
            Dim m_Group As MapMarkerGroup
            m_Group = m__MarkerGroups.AddMarkerGroup("Priority", MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPriority)
            For i As Integer = 1 To 9
                m_Group.AddIconMarker("Priority " & i.ToString, CType(i, MmStockIcon))
            Next
            m_Group = m__MarkerGroups.AddMarkerGroup("Progress", MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPercentage)
            Dim i_Percent() As Integer = {0, 10, 25, 35, 50, 65, 75, 90, 100}
            For i As Integer = 0 To 8
                m_Group.AddIconMarker(i_Percent(i).ToString & "%", CType(20 + i, MmStockIcon))
            Next
            m__MarkerGroups.AddMarkerGroup("Tags", MmMapMarkerGroupType.mmMapMarkerGroupTypeTag)
            m__MarkerGroups.AddMarkerGroup("Resources", MmMapMarkerGroupType.mmMapMarkerGroupTypeResource)
            m__MarkerGroups.AddMarkerGroup("Categories", MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel)
            m__MarkerGroups.AddMarkerGroup("Fill Colors", MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor)
            m__MarkerGroups.AddMarkerGroup("Font Colors", MmMapMarkerGroupType.mmMapMarkerGroupTypeFontColor)
        End Sub

        Friend Function p_AllTopics() As List(Of Topic)
            Dim m_Result As New List(Of Topic)()
            If m__CentralTopic IsNot Nothing Then m__CentralTopic.p_AddTree(m_Result)
            For Each m_Topic In m__Floating
                m_Topic.p_AddTree(m_Result)
            Next
            For Each m_Relationship In m__Relationships
                For Each m_Topic In m_Relationship.m__Callouts
                    m_Topic.p_AddTree(m_Result)
                Next
            Next
            Return m_Result
        End Function

        Friend Sub p_Raise(e_Flag As MmEventFlag, e_Time As MmEventTime, o_Source As Object)
            If Not b__Quiet Then m__Application.p_Raise(e_Flag, e_Time, o_Source)
        End Sub

    End Class

    ''' <summary>A snapshot of document objects, 1-based.</summary>
    Public Class Range_
        Inherits HostIndexedList_(Of DocumentObject)

        Friend Sub New(m_Items As List(Of DocumentObject))
            MyBase.New(m_Items, b_Live:=True)
        End Sub

    End Class

    ''' <summary>A snapshot of topics, 1-based.</summary>
    Public Class Topics_
        Inherits HostIndexedList_(Of Topic)

        Friend Sub New(m_Items As IEnumerable(Of Topic))
            MyBase.New(New List(Of Topic)(m_Items), b_Live:=True)
        End Sub

    End Class

    ''' <summary>The document's selection, 1-based; the first item is the primary object.</summary>
    Public Class Selection_
        Inherits HostIndexedList_(Of DocumentObject)

        Private ReadOnly m__Document As Document

        Friend Sub New(m_Document As Document)
            m__Document = m_Document
        End Sub

        Public ReadOnly Property PrimaryObject As DocumentObject
            Get
                Return If(m__Items.Count > 0, m__Items(0), Nothing)
            End Get
        End Property

        Public ReadOnly Property PrimaryTopic As Topic
            Get
                Return m__Items.OfType(Of Topic)().FirstOrDefault()
            End Get
        End Property

        ''' <summary>Selects exactly these topics and raises SelectionChanged.</summary>
        Public Sub [Set](topics As IEnumerable(Of Topic))
            m__Items.Clear()
            For Each m_Topic In topics
                If Not m__Items.Contains(m_Topic) Then m__Items.Add(m_Topic)
            Next
            m__Document.p_Raise(MmEventFlag.mmEventFlagDocumentSelectionChanged, MmEventTime.mmEventTimeAfter, m__Document)
        End Sub

        Friend Function p_Contains(m_Object As DocumentObject) As Boolean
            Return m__Items.Contains(m_Object)
        End Function

        Friend Sub p_Remove(m_Object As DocumentObject)
            If m__Items.Remove(m_Object) Then m__Document.p_Raise(MmEventFlag.mmEventFlagDocumentSelectionChanged, MmEventTime.mmEventTimeAfter, m__Document)
        End Sub

        Friend Sub p_Clear()
            m__Items.Clear()
        End Sub

    End Class

    ''' <summary>An undoable step: Start raises Fire; everything done in it is undone by one Document.Undo.</summary>
    Public Class Transaction

        Private ReadOnly m__Document As Document
        Private ReadOnly s__Name As String
        Private b__IsExecuting As Boolean = False

        Public Event Fire(pDocument As Document)

        Friend Sub New(m_Document As Document, s_Name As String)
            m__Document = m_Document
            s__Name = s_Name
        End Sub

        Public ReadOnly Property IsExecuting As Boolean
            Get
                Return b__IsExecuting
            End Get
        End Property

        Public Sub Start()
            Dim x_Snapshot As XElement = MapXml.f_Write(m__Document).Root
            b__IsExecuting = True
            Try
                RaiseEvent Fire(m__Document)
            Finally
                b__IsExecuting = False
                m__Document.p_PushUndo(x_Snapshot)
            End Try
        End Sub

    End Class

End Namespace

' Stand-in for the host application's object model, not the real host: the Application (documents,
' events, library folders, version, utilities). The user-interface part is in ApplicationUI.vb.

Imports System.IO
Imports System.Security.Cryptography

Namespace Mindjet.MindManager.Interop

    ''' <summary>The stand-in host application: open documents, events and library folders.</summary>
    Partial Public Class Application

        Private ReadOnly s__HomeFolder As String
        Private ReadOnly m__Documents As Documents_
        Private ReadOnly m__Events As New Events_()
        Private ReadOnly m__Utilities As New Utilities_()
        Private m__ActiveDocument As Document = Nothing

        Public Sub New(Optional s_HomeFolder As String = Nothing)
            If String.IsNullOrEmpty(s_HomeFolder) Then
                s_HomeFolder = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".host-standin")
            End If
            s__HomeFolder = s_HomeFolder
            Directory.CreateDirectory(s__HomeFolder)
            m__Documents = New Documents_(Me)
        End Sub

        Public ReadOnly Property ActiveDocument As Document
            Get
                Return m__ActiveDocument
            End Get
        End Property

        ''' <summary>
        ''' visibleOnly is ignored in this stub, which always returns every open document; the host
        ''' can limit the collection to visible documents with it.
        ''' </summary>
        Public ReadOnly Property Documents(Optional visibleOnly As Boolean = False) As Documents_
            Get
                Return m__Documents
            End Get
        End Property

        Public ReadOnly Property Events As Events_
            Get
                Return m__Events
            End Get
        End Property

        Public ReadOnly Property Utilities As Utilities_
            Get
                Return m__Utilities
            End Get
        End Property

        ''' <summary>
        ''' This stub always returns the fixed value 9.0.0, unlike the host, which reports its own
        ''' installed version, so any version check made against this stub always sees the same
        ''' result.
        ''' </summary>
        Public ReadOnly Property Version As String
            Get
                Return "9.0.0"
            End Get
        End Property

        ''' <summary>
        ''' This stub always returns 9.0, where the host gives the version of the object model it
        ''' implements.
        ''' </summary>
        Public ReadOnly Property ObjectModelVersion As String
            Get
                Return "9.0"
            End Get
        End Property

        ''' <summary>Library folder &lt;home&gt;/Library/&lt;leaf&gt;/ (created, with trailing separator).</summary>
        Public ReadOnly Property Path(directory As MmDirectory) As String
            Get
                Dim s_Leaf As String
                Select Case directory
                    Case MmDirectory.mmDirectoryTemplates : s_Leaf = "Templates"
                    Case MmDirectory.mmDirectoryMapParts : s_Leaf = "Map Parts"
                    Case MmDirectory.mmDirectoryStyles : s_Leaf = "Styles"
                    Case MmDirectory.mmDirectoryIcons : s_Leaf = "Icons"
                    Case MmDirectory.mmDirectoryImages : s_Leaf = "Images"
                    Case MmDirectory.mmDirectoryMarkers : s_Leaf = "Markers"
                    Case MmDirectory.mmDirectoryBackgrounds : s_Leaf = "Backgrounds"
                    Case MmDirectory.mmDirectoryMacros : s_Leaf = "Macros"
                    Case Else : s_Leaf = "Folder" & CInt(directory).ToString
                End Select
                Dim s_Path As String = System.IO.Path.Combine(s__HomeFolder, "Library", s_Leaf)
                System.IO.Directory.CreateDirectory(s_Path)
                Return s_Path & System.IO.Path.DirectorySeparatorChar
            End Get
        End Property

        ''' <summary>Raises the Idle user-interface event; the host window calls it when idle.</summary>
        Public Sub OnIdle()
            m__Events.p_Raise(MmEventFlag.mmEventFlagIdle, MmEventTime.mmEventTimeAfter, Me)
        End Sub

        Friend Sub p_Raise(e_Flag As MmEventFlag, e_Time As MmEventTime, o_Source As Object)
            m__Events.p_Raise(e_Flag, e_Time, o_Source)
        End Sub

        Friend Sub p_Activate(m_Document As Document)
            m__ActiveDocument = m_Document
            If m_Document IsNot Nothing Then p_Raise(MmEventFlag.mmEventFlagDocumentActivated, MmEventTime.mmEventTimeAfter, m_Document)
        End Sub

        Friend Sub p_Closed(m_Document As Document)
            m__Documents.p_Remove(m_Document)
            If m__ActiveDocument Is m_Document Then
                m__ActiveDocument = Nothing
                If m__Documents.Count > 0 Then p_Activate(m__Documents.p_Last)
            End If
        End Sub

    End Class

    ''' <summary>The open documents.</summary>
    Public Class Documents_
        Inherits HostCountedList_(Of Document)

        Private ReadOnly m__Application As Application
        Private i__NewCount As Integer = 0

        Friend Sub New(m_Application As Application)
            m__Application = m_Application
        End Sub

        ''' <summary>A new map with a central topic "Central Topic" and the mandatory marker groups; it becomes active.</summary>
        Public Function Add() As Document
            i__NewCount += 1
            Dim m_Document As New Document(m__Application, "Map" & i__NewCount.ToString)
            m_Document.p_SetDefaultGroups()
            m__Items.Add(m_Document)
            m__Application.p_Activate(m_Document)
            Return m_Document
        End Function

        ''' <summary>Opens a stand-in XML map; it becomes active.</summary>
        Public Function Open(path As String) As Document
            Dim s_Full As String = System.IO.Path.GetFullPath(path)
            Dim m_Document As New Document(m__Application, System.IO.Path.GetFileName(s_Full))
            m_Document.p_Load(System.Xml.Linq.XDocument.Load(s_Full).Root)
            m_Document.p_SetFullName(s_Full)
            m__Items.Add(m_Document)
            m__Application.p_Activate(m_Document)
            Return m_Document
        End Function

        Friend Sub p_Remove(m_Document As Document)
            m__Items.Remove(m_Document)
        End Sub

        Friend ReadOnly Property p_Last As Document
            Get
                Return m__Items(m__Items.Count - 1)
            End Get
        End Property

    End Class

    ''' <summary>Registered event objects.</summary>
    Public Class Events_

        Private ReadOnly m__Items As New List(Of [Event])()

        Public ReadOnly Property Count As Integer
            Get
                Return m__Items.Count
            End Get
        End Property

        Public Function AddUserInterfaceEvent(eventFlags As Integer) As [Event]
            Dim m_Event As New [Event](eventFlags, False, False)
            m__Items.Add(m_Event)
            Return m_Event
        End Function

        ''' <summary>With before True the event fires before the change; without it (or with after True) after it.</summary>
        Public Function AddDocumentEvent(eventFlags As Integer, Optional before As Boolean = False, Optional after As Boolean = False) As [Event]
            Dim m_Event As New [Event](eventFlags, before, after)
            m__Items.Add(m_Event)
            Return m_Event
        End Function

        Friend Sub p_Raise(e_Flag As MmEventFlag, e_Time As MmEventTime, o_Source As Object)
            For Each m_Event In m__Items.ToArray()
                m_Event.p_Raise(e_Flag, e_Time, o_Source)
            Next
        End Sub

    End Class

    ''' <summary>An event registration: raises Fire for its flags while Enabled.</summary>
    Public Class [Event]

        Private ReadOnly i__Flags As Integer
        Private ReadOnly b__Before As Boolean
        Private ReadOnly b__After As Boolean

        Public Event Fire(eventFlag As Integer, time As MmEventTime, pSource As Object, ByRef pExtra As Object)

        Public Property Enabled As Boolean = True

        Friend Sub New(i_Flags As Integer, b_Before As Boolean, b_After As Boolean)
            i__Flags = i_Flags
            b__Before = b_Before
            b__After = b_After Or Not b_Before
        End Sub

        Friend Sub p_Raise(e_Flag As MmEventFlag, e_Time As MmEventTime, o_Source As Object)
            If Not Enabled OrElse (i__Flags And CInt(e_Flag)) = 0 Then Exit Sub
            If e_Time = MmEventTime.mmEventTimeBefore AndAlso Not b__Before Then Exit Sub
            If e_Time = MmEventTime.mmEventTimeAfter AndAlso Not b__After Then Exit Sub
            Dim o_Extra As Object = Nothing
            RaiseEvent Fire(CInt(e_Flag), e_Time, o_Source, o_Extra)
        End Sub

    End Class

    ''' <summary>Host utilities: custom icon signatures and Base64 decoding.</summary>
    Public Class Utilities_

        ''' <summary>The signature of an icon file: Base64 of the MD5 of its bytes.</summary>
        Public Function GetCustomIconSignature(path As String) As String
            Return f_Signature(File.ReadAllBytes(path))
        End Function

        ''' <summary>Decodes base64 into bytes (as many as fit) and gives the decoded length in count.</summary>
        Public Sub Base64ToBinary(bytes As Byte(), ByRef count As Integer, base64 As String)
            Dim b_Data As Byte() = Convert.FromBase64String(base64)
            Array.Copy(b_Data, bytes, Math.Min(b_Data.Length, bytes.Length))
            count = b_Data.Length
        End Sub

        Friend Shared Function f_Signature(b_Data As Byte()) As String
            Using o_Md5 = MD5.Create()
                Return Convert.ToBase64String(o_Md5.ComputeHash(b_Data))
            End Using
        End Function

    End Class

    ''' <summary>External-document state: stand-in documents are never external or loading.</summary>
    Public Class ExternalDocument_

        ''' <summary>
        ''' Always False in this stub, unlike the host, which reports whether the document actually
        ''' comes from an external source.
        ''' </summary>
        Public ReadOnly Property IsExternal As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Always False in this stub, where the host reports True while a document is still
        ''' loading.
        ''' </summary>
        Public ReadOnly Property IsLoading As Boolean
            Get
                Return False
            End Get
        End Property

    End Class

    ''' <summary>A document window; the stand-in has no native window handle.</summary>
    Public Class Window_

        ''' <summary>
        ''' Always 0 in this stub, unlike the host, which gives the native handle of the document
        ''' window.
        ''' </summary>
        Public ReadOnly Property hWnd As Integer
            Get
                Return 0
            End Get
        End Property

    End Class

End Namespace

Imports Microsoft.Win32
Imports Mindjet.MindManager.Interop

''' <summary>
''' Test support: starts the stand-in host on a copy of a map in a home folder of its own and loads
''' the add-in into it as the host does (New Connect, OnConnection, OnStartupComplete); Dispose
''' unloads it (OnBeginShutdown, OnDisconnection).
''' </summary>
Friend Class HostSession
    Implements IDisposable

    Friend Const T_OptionsKey As String = "Software\PowerMarkers\MM9"
    Friend ReadOnly App As Application
    Friend ReadOnly Doc As Document
    Friend ReadOnly Home As String
    Private ReadOnly o_Connect As New PowerMarkersMM9.Connect

    Friend Sub New(Optional ByVal s_Map As String = "Sample.xml", Optional ByVal b_Connect As Boolean = True)
        ' No splash on the first idle: it is modal and would wait for a click.
        SetOption("ShowSplash", 0)
        Home = IO.Path.Combine(IO.Path.GetTempPath(), "pm-tests-" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(Home)
        App = New Application(Home)
        If s_Map IsNot Nothing Then
            Dim s_Copy As String = IO.Path.Combine(Home, IO.Path.GetFileName(s_Map))
            IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, s_Map), s_Copy)
            Doc = App.Documents.Open(s_Copy)
            Doc.Activate()
        End If
        If b_Connect Then Connect()
    End Sub

    Friend Sub Connect()
        Dim a_Custom As Array = New Object() {}
        o_Connect.OnConnection(App, Extensibility.ext_ConnectMode.ext_cm_AfterStartup, Nothing, a_Custom)
        o_Connect.OnStartupComplete(a_Custom)
    End Sub

    Friend Sub Disconnect()
        Dim a_Custom As Array = New Object() {}
        o_Connect.OnBeginShutdown(a_Custom)
        o_Connect.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, a_Custom)
    End Sub

    ''' <summary>The add-in's group on the host's View tab, or Nothing.</summary>
    Friend Function AddInGroup() As RibbonGroup
        Return App.Ribbon.Tabs.FindRibbonTab(MmRibbonTab.mmRibbonTabMMView).Groups.FindRibbonGroupByUri("urn:powermarkers:mm9:group")
    End Function

    ''' <summary>The add-in's ribbon command with the given caption.</summary>
    Friend Function Command(ByVal s_Caption As String) As Command
        Return AddInGroup().GroupControls.Cast(Of Control).First(Function(c) c.Command.Caption = s_Caption).Command
    End Function

    Friend Function Topic(ByVal s_Text As String) As Topic
        Return Doc.Range(MmRange.mmRangeAllTopics, True).Cast(Of Topic).First(Function(t) t.Text = s_Text)
    End Function

    ''' <summary>Raises the host's idle event, as often as the add-in needs to notice a still UI.</summary>
    Friend Sub Idle(Optional ByVal i_Times As Integer = 1)
        For i As Integer = 1 To i_Times
            App.OnIdle()
        Next
    End Sub

    Friend Shared Sub SetOption(ByVal s_Name As String, ByVal o_Value As Object)
        Using o_Key As RegistryKey = Registry.CurrentUser.CreateSubKey(T_OptionsKey)
            o_Key.SetValue(s_Name, o_Value)
        End Using
    End Sub

    Friend Shared Sub DeleteOption(ByVal s_Name As String)
        Using o_Key As RegistryKey = Registry.CurrentUser.CreateSubKey(T_OptionsKey)
            o_Key.DeleteValue(s_Name, False)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Disconnect()
        Try
            IO.Directory.Delete(Home, True)
        Catch
        End Try
    End Sub

End Class

''' <summary>
''' Answers the modal windows that open while it is alive (message boxes and the add-in's dialogues)
''' from a Windows Forms timer, which ticks inside their message loops: each time a window is
''' shown, it is noted in Seen and its DialogResult set to the answer; an answer of None leaves the
''' window to close itself (the answer clicked one of its buttons).
''' </summary>
Friend Class ModalAnswerer
    Implements IDisposable

    Private WithEvents o_Timer As New Timer With {.Interval = 100}
    Private ReadOnly f_Answer As Func(Of Form, DialogResult)
    Private ReadOnly o_Showing As New HashSet(Of Form)
    Friend ReadOnly Seen As New List(Of Form)

    Friend Sub New(ByVal f_AnswerFor As Func(Of Form, DialogResult))
        f_Answer = f_AnswerFor
        o_Timer.Start()
    End Sub

    ''' <summary>The text of a message box (Mono keeps it in a private field), else the caption.</summary>
    Friend Shared Function f_Text(ByVal o_Form As Form) As String
        Dim o_Field As Reflection.FieldInfo = o_Form.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return If(o_Field Is Nothing, o_Form.Text, CStr(o_Field.GetValue(o_Form)))
    End Function

    Private Sub o_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles o_Timer.Tick
        For Each o_Form As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToList()
            If o_Form.Modal AndAlso o_Form.Visible AndAlso o_Showing.Add(o_Form) Then
                AddHandler o_Form.VisibleChanged, AddressOf p_Hidden
                Seen.Add(o_Form)
                Dim e_Result As DialogResult = f_Answer(o_Form)
                If e_Result <> DialogResult.None Then o_Form.DialogResult = e_Result
            End If
        Next
    End Sub

    Private Sub p_Hidden(ByVal sender As Object, ByVal e As EventArgs)
        Dim o_Form As Form = DirectCast(sender, Form)
        If Not o_Form.Visible Then
            RemoveHandler o_Form.VisibleChanged, AddressOf p_Hidden
            o_Showing.Remove(o_Form)
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        o_Timer.Stop()
        o_Timer.Dispose()
    End Sub

End Class

''' <summary>J35: the Help command and F1 in a dialogue open the .chm beside the DLL in the viewer stand-in.</summary>
Public Class HelpTests

    <Fact>
    Public Sub HelpCommandAndF1InConfigure_HandTheChmBesideTheDllToTheViewerAtTheirContext()
        Dim s_Log As String = IO.Path.GetTempFileName()
        Environment.SetEnvironmentVariable("HH_STANDIN_LOG", s_Log)
        Environment.SetEnvironmentVariable("HH_STANDIN_VIEWER", "true")
        HelpModule.p_PutStandInsOnPath()
        Dim s_Chm As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PowerMarkers.chm")
        Try
            Using o_Host As New HostSession()
                o_Host.Command("Help").Execute()
                Assert.Equal({"mapid= path=" & s_Chm}, HelpModule.f_WaitForLines(s_Log, 1))

                ' F1 in the Configure dialogue (KeyPreview), then the dialogue is cancelled.
                Using o_Answerer As New ModalAnswerer(Function(o_Form)
                                                          HelpModule.p_PressF1(o_Form)
                                                          Return DialogResult.Cancel
                                                      End Function)
                    o_Host.Command("Configure").Execute()
                    Assert.Equal("frmConfig", o_Answerer.Seen.Single().GetType().Name)
                End Using
                Assert.Equal("mapid=217 path=" & s_Chm, HelpModule.f_WaitForLines(s_Log, 2).Last())
            End Using
        Finally
            Environment.SetEnvironmentVariable("HH_STANDIN_LOG", Nothing)
            IO.File.Delete(s_Log)
        End Try
    End Sub

End Class

Friend Module HelpModule

    ''' <summary>Puts the repository's stubs/bin (hh.exe stand-in) first on PATH if it is not there.</summary>
    Friend Sub p_PutStandInsOnPath()
        Dim s_Bin As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", "bin"))
        Dim s_Path As String = Environment.GetEnvironmentVariable("PATH")
        If Not s_Path.Split(IO.Path.PathSeparator).Any(Function(s) IO.File.Exists(IO.Path.Combine(s, "hh.exe"))) Then
            Environment.SetEnvironmentVariable("PATH", s_Bin & IO.Path.PathSeparator & s_Path)
        End If
    End Sub

    ''' <summary>F1 as the form sees it first (KeyPreview).</summary>
    Friend Sub p_PressF1(ByVal o_Form As Form)
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(o_Form, {New KeyEventArgs(Keys.F1)})
    End Sub

    ''' <summary>The viewer stand-in runs on its own: waits up to 5 s for the log to hold i_Count lines.</summary>
    Friend Function f_WaitForLines(ByVal s_Log As String, ByVal i_Count As Integer) As String()
        Dim as_Lines() As String = {}
        For i As Integer = 1 To 50
            as_Lines = IO.File.ReadAllLines(s_Log)
            If as_Lines.Length >= i_Count Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Return as_Lines
    End Function

End Module

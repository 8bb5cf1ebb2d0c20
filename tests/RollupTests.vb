Imports Mindjet.MindManager.Interop

''' <summary>J14-J16, J23, J38: updating, auto mode and the roll-up behaviours.</summary>
Public Class RollupTests

    <Fact>
    Public Sub Update_RecomputesParentAfterChildPriorityChanged()
        Using o_Host As New HostSession()
            o_Host.Command("Active").Execute()
            o_Host.Topic("API").Task.Priority = MmTaskPriority.mmTaskPriority1
            ' Not in auto mode: nothing follows the edit until Update.
            Assert.Equal(MmTaskPriority.mmTaskPriority3, o_Host.Topic("Backend").Task.Priority)

            o_Host.Command("Update").Execute()
            Assert.Equal(MmTaskPriority.mmTaskPriority1, o_Host.Topic("Backend").Task.Priority)
            Assert.Equal(MmTaskPriority.mmTaskPriority1, o_Host.Topic("Build").Task.Priority)
        End Using
    End Sub

    <Fact>
    Public Sub Auto_ChecksAutoAndActive_DisablesUpdate_OffAgainReenablesUpdate()
        Using o_Host As New HostSession()
            o_Host.Command("Auto").Execute()
            Assert.Equal({True, True, False}, RollupModule.f_State(o_Host, "Active", "Auto", "Update"))

            o_Host.Command("Auto").Execute()
            Assert.Equal({True, False, True}, RollupModule.f_State(o_Host, "Active", "Auto", "Update"))
        End Using
    End Sub

    <Fact>
    Public Sub AutoMode_AddedAndDeletedSubtopic_ParentFollowsOnIdle()
        Using o_Host As New HostSession()
            o_Host.Command("Auto").Execute()

            Dim o_Hotfix As Topic = o_Host.Topic("Backend").AddSubTopic("Hotfix")
            o_Hotfix.Task.Priority = MmTaskPriority.mmTaskPriority1
            ' Selected first, as before a delete key: the add-in notes the parent at selection time.
            o_Host.Doc.Selection.Set({o_Hotfix})
            RollupModule.p_IdleUntil(o_Host, Function() o_Host.Topic("Build").Task.Priority = MmTaskPriority.mmTaskPriority1)
            Assert.Equal(MmTaskPriority.mmTaskPriority1, o_Host.Topic("Backend").Task.Priority)
            Assert.Equal(MmTaskPriority.mmTaskPriority1, o_Host.Topic("Build").Task.Priority)

            o_Hotfix.Delete()
            RollupModule.p_IdleUntil(o_Host, Function() o_Host.Topic("Build").Task.Priority = MmTaskPriority.mmTaskPriority3)
            Assert.Equal(MmTaskPriority.mmTaskPriority3, o_Host.Topic("Backend").Task.Priority)
            Assert.Equal(MmTaskPriority.mmTaskPriority3, o_Host.Topic("Build").Task.Priority)
        End Using
    End Sub

    <Fact>
    Public Sub Enable_AveragesPercentComplete_CombinesTextLabels()
        Using o_Host As New HostSession()
            o_Host.Topic("Requirements").Task.Complete = 25
            o_Host.Topic("Architecture").Task.Complete = 75
            o_Host.Command("Active").Execute()

            ' "Progress =" averages: (25 + 75) / 2.
            Assert.Equal(50, o_Host.Topic("Design").Task.Complete)
            ' "Tags =" combines: each parent gets the union of its children's labels.
            Assert.True(o_Host.Topic("Design").TextLabels.ContainsTextLabel("Review"))
            Assert.False(o_Host.Topic("Design").TextLabels.ContainsTextLabel("Urgent"))
            Assert.True(o_Host.Topic("Build").TextLabels.ContainsTextLabel("Urgent"))
        End Using
    End Sub

    <Fact>
    Public Sub Enable_RollsCustomIconUp_AndCachesItsPngInTemp()
        Const T_Star As String = "3/WNyRVIpTSjJfuQx4BtbQ=="
        Dim ab_Png() As Byte = RollupModule.f_SamplePng(T_Star)
        ' The cache is only written when missing: remove any copy of this icon left by earlier runs.
        For Each s_File As String In IO.Directory.GetFiles(IO.Path.GetTempPath(), "Icon-*.png")
            If IO.File.ReadAllBytes(s_File).SequenceEqual(ab_Png) Then IO.File.Delete(s_File)
        Next
        Using o_Host As New HostSession()
            o_Host.Command("Active").Execute()

            Assert.True(o_Host.Topic("Backend").Icons.ContainsCustomIcon(T_Star))
            Assert.True(o_Host.Topic("Build").Icons.ContainsCustomIcon(T_Star))
            Assert.False(o_Host.Topic("Design").Icons.ContainsCustomIcon(T_Star))
            Assert.Contains(IO.Directory.GetFiles(IO.Path.GetTempPath(), "Icon-*.png"), Function(s) IO.File.ReadAllBytes(s).SequenceEqual(ab_Png))
        End Using
    End Sub

End Class

Friend Module RollupModule

    ''' <summary>The ribbon state of the named commands: Checked of each but the last, Enabled of the last.</summary>
    Friend Function f_State(ByVal o_Host As HostSession, ByVal ParamArray as_Captions() As String) As Boolean()
        Dim ab_State As New List(Of Boolean)
        For i As Integer = 0 To as_Captions.Length - 1
            Dim b_Enabled, b_Checked As Boolean
            o_Host.Command(as_Captions(i)).QueryState(b_Enabled, b_Checked)
            ab_State.Add(If(i = as_Captions.Length - 1, b_Enabled, b_Checked))
        Next
        Return ab_State.ToArray()
    End Function

    ''' <summary>
    ''' Idle ticks every 100 ms (the add-in acts on idle only once the UI has been still for 2 s)
    ''' until f_Done holds or i_Milliseconds have passed.
    ''' </summary>
    Friend Sub p_IdleUntil(ByVal o_Host As HostSession, ByVal f_Done As Func(Of Boolean), Optional ByVal i_Milliseconds As Integer = 6000)
        Dim o_Watch As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        Do
            o_Host.Idle()
            If f_Done() Then Exit Do
            Threading.Thread.Sleep(100)
        Loop While o_Watch.ElapsedMilliseconds < i_Milliseconds
    End Sub

    ''' <summary>The PNG of a custom icon as the sample map stores it.</summary>
    Friend Function f_SamplePng(ByVal s_Signature As String) As Byte()
        Dim o_Map As Xml.Linq.XElement = Xml.Linq.XElement.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample.xml"))
        Return Convert.FromBase64String(o_Map.Descendants("customIcon").First(Function(e) CStr(e.Attribute("signature")) = s_Signature).Value)
    End Function

End Module

Imports Mindjet.MindManager.Interop

''' <summary>J26, J27: markers named with a rule, set by an Enable run over the map.</summary>
Public Class RuleTests

    <Fact>
    Public Sub Enable_SetsTaskResourceAndOverdueRuleMarkers()
        ' The rule groups are added to the map before Connect, so they are already there when the
        ' add-in connects and Active runs over the map.
        Using o_Host As New HostSession(b_Connect:=False)
            ' The text after "$" is the rule: this Clock marker goes on topics whose task
            ' resources contain "Bob".
            o_Host.Doc.MapMarkerGroups.AddMarkerGroup("Rules =", MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon) _
                .AddIconMarker("Late $ task:resources:contains:Bob", MmStockIcon.mmStockIconClock)
            o_Host.Connect()
            o_Host.Command("Active").Execute()

            Assert.True(o_Host.Topic("API").Icons.ContainsStockIcon(MmStockIcon.mmStockIconClock))
            ' Only matching topics get the marker; Database is expected to stay without the Clock.
            Assert.False(o_Host.Topic("Database").Icons.ContainsStockIcon(MmStockIcon.mmStockIconClock))
            ' The sample's "Late $ task:duedate:overdue": Architecture is half done and was due in 2024.
            Assert.True(o_Host.Topic("Architecture").Icons.ContainsStockIcon(MmStockIcon.mmStockIconExclamation))
            Assert.False(o_Host.Topic("API").Icons.ContainsStockIcon(MmStockIcon.mmStockIconExclamation))
        End Using
    End Sub

    ''' <summary>Key rules match the clean text (line breaks and double spaces made single spaces).</summary>
    <Fact>
    Public Sub Enable_KeyRulesStripKeywordFromCleanTextAndSetMarker()
        Using o_Host As New HostSession(b_Connect:=False)
            Dim m_Group As MapMarkerGroup = o_Host.Doc.MapMarkerGroups.AddMarkerGroup("Keys =", MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon)
            ' Two key rules: one matches text containing "!!", the other text ending in "##".
            m_Group.AddIconMarker("Urgent $ key:contains:!!", MmStockIcon.mmStockIconStar)
            m_Group.AddIconMarker("Soon $ key:endswith:##", MmStockIcon.mmStockIconStop)
            ' The double space is cleaned to one, so the text is matched as "Call !! Bob"; after
            ' the keyword is stripped, it reads "Call Bob".
            Dim m_Contains As Topic = o_Host.Topic("Test").AddSubTopic("Call  !! Bob")
            ' The line break becomes a space, so the clean text "Call Bob ##" ends with "##".
            Dim m_EndsWith As Topic = o_Host.Topic("Test").AddSubTopic("Call Bob" & vbCrLf & "##")
            o_Host.Connect()
            o_Host.Command("Active").Execute()

            ' The keyword and the space it leaves are both gone from the stored text.
            Assert.Equal("Call Bob", m_Contains.Text)
            Assert.True(m_Contains.Icons.ContainsStockIcon(MmStockIcon.mmStockIconStar))
            Assert.Equal("Call Bob", m_EndsWith.Text)
            Assert.True(m_EndsWith.Icons.ContainsStockIcon(MmStockIcon.mmStockIconStop))
        End Using
    End Sub

    ''' <summary>A lone quote mark is a plain value, not an empty quoted one.</summary>
    <Fact>
    Public Sub Enable_RuleWithALoneQuoteAsItsValue_MatchesThatCharacter()
        Using o_Host As New HostSession(b_Connect:=False)
            o_Host.Doc.MapMarkerGroups.AddMarkerGroup("Quotes =", MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon) _
                .AddIconMarker("Quoted $ text:contains:'", MmStockIcon.mmStockIconQuestion)
            ' The apostrophe in this text is the character the rule looks for.
            Dim m_Quoted As Topic = o_Host.Topic("Test").AddSubTopic("Bob's data")
            ' Any message box raised during Connect or Active is answered OK and recorded; the
            ' rule must be read without one.
            Using o_Answerer As New ModalAnswerer(Function(o_Form) DialogResult.OK)
                o_Host.Connect()
                o_Host.Command("Active").Execute()
                Assert.Empty(o_Answerer.Seen)
            End Using

            Assert.True(m_Quoted.Icons.ContainsStockIcon(MmStockIcon.mmStockIconQuestion))
            ' A topic whose text has no quote mark stays unmarked.
            Assert.False(o_Host.Topic("Release").Icons.ContainsStockIcon(MmStockIcon.mmStockIconQuestion))
        End Using
    End Sub

End Class

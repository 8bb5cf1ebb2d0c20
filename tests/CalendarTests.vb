Imports Mindjet.MindManager.Interop

''' <summary>J28: calendar and fiscal-year periods, with the fiscal-year start from the options (FYIndex into msg 383).</summary>
Public Class CalendarTests

    ''' <summary>The fiscal year that holds today, starting on 1 April (FYIndex 1 in msg 383's table).</summary>
    Private Shared Function f_AprilYearStart() As Date
        Dim d_Start As New Date(Date.Today.Year, 4, 1)
        If Date.Today < d_Start Then d_Start = d_Start.AddYears(-1)
        Return d_Start
    End Function

    <Fact>
    Public Sub Enable_FiscalYearRulesFollowTheChosenYearStart()
        HostSession.SetOption("FYIndex", 1)
        Try
            Dim d_Start As Date = f_AprilYearStart()
            Using o_Host As New HostSession(b_Connect:=False)
                Dim m_Group As MapMarkerGroup = o_Host.Doc.MapMarkerGroups.AddMarkerGroup("Fiscal =", MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon)
                m_Group.AddIconMarker("This FY $ duedate:this:fyear", MmStockIcon.mmStockIconArrowDown)
                m_Group.AddIconMarker("Next FY $ duedate:next:fyear", MmStockIcon.mmStockIconArrowUp)
                Dim m_First As Topic = o_Host.Topic("Test").AddSubTopic("First day")
                m_First.Task.DueDate = d_Start
                Dim m_Before As Topic = o_Host.Topic("Test").AddSubTopic("Day before")
                m_Before.Task.DueDate = d_Start.AddDays(-1)
                Dim m_Next As Topic = o_Host.Topic("Test").AddSubTopic("Next year")
                m_Next.Task.DueDate = d_Start.AddYears(1)
                o_Host.Connect()
                o_Host.Command("Active").Execute()

                Assert.True(m_First.Icons.ContainsStockIcon(MmStockIcon.mmStockIconArrowDown))
                Assert.False(m_Before.Icons.ContainsStockIcon(MmStockIcon.mmStockIconArrowDown))
                Assert.False(m_Next.Icons.ContainsStockIcon(MmStockIcon.mmStockIconArrowDown))
                Assert.True(m_Next.Icons.ContainsStockIcon(MmStockIcon.mmStockIconArrowUp))
            End Using
        Finally
            HostSession.DeleteOption("FYIndex")
        End Try
    End Sub

    ''' <summary>The calendar report (trace report 118) starts with its caption.</summary>
    <Fact>
    Public Sub CalendarReport_FirstLineNamesTheCalendarAndCaption()
        Using o_Host As New HostSession()
            Dim s_Report As String = PowerMarkersMM9.AutoMarkers.o_Calendar.Dump("Current calendar")
            Assert.Equal("clsCalendar() Current calendar", s_Report.Split({vbCrLf, vbLf}, StringSplitOptions.None)(0))
        End Using
    End Sub

    ''' <summary>A new fiscal-year start chosen on the options page applies to the next update.</summary>
    <Fact>
    Public Sub OptionsPage_NewYearStartAppliesToTheNextUpdate()
        ' A due date in the April-based fiscal year that holds today but outside this calendar year.
        Dim d_Start As Date = f_AprilYearStart()
        Dim d_Due As Date = If(d_Start.Year = Date.Today.Year, d_Start.AddYears(1).AddDays(-1), d_Start)
        HostSession.SetOption("FYIndex", 0)
        Try
            Using o_Host As New HostSession(b_Connect:=False)
                o_Host.Doc.MapMarkerGroups.AddMarkerGroup("Fiscal =", MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon) _
                    .AddIconMarker("This FY $ duedate:this:fyear", MmStockIcon.mmStockIconArrowDown)
                Dim m_Due As Topic = o_Host.Topic("Test").AddSubTopic("Due")
                m_Due.Task.DueDate = d_Due
                o_Host.Connect()
                o_Host.Command("Active").Execute()
                Assert.False(m_Due.Icons.ContainsStockIcon(MmStockIcon.mmStockIconArrowDown))

                Dim m_Pane As OptionPane = o_Host.App.OptionPanes(1)
                m_Pane.RaiseInitializeData()
                CType(System.Windows.Forms.Control.FromHandle(New IntPtr(m_Pane.hWnd)), PowerMarkersMM9.frmOptions).cboFYStart.SelectedIndex = 1
                Assert.True(m_Pane.RaiseValidateData())
                m_Pane.RaiseSubmit()
                o_Host.Command("Update").Execute()

                Assert.True(m_Due.Icons.ContainsStockIcon(MmStockIcon.mmStockIconArrowDown))
            End Using
        Finally
            HostSession.DeleteOption("FYIndex")
        End Try
    End Sub

    ''' <summary>
    ''' After the date changes the next update builds a new calendar (AutoMarkers.vb:441); fiscal rules
    ''' must still work on it.
    ''' </summary>
    <Fact>
    Public Sub NewDayCalendar_FiscalRulesStillHold()
        Using o_Host As New HostSession(b_Connect:=False)
            o_Host.Doc.MapMarkerGroups.AddMarkerGroup("Fiscal =", MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon) _
                .AddIconMarker("This FY $ duedate:this:fyear", MmStockIcon.mmStockIconArrowDown)
            Dim m_Due As Topic = o_Host.Topic("Test").AddSubTopic("Due")
            m_Due.Task.DueDate = Date.Today
            o_Host.Connect()
            ' What p_RefreshCalendar does once the date has changed.
            PowerMarkersMM9.AutoMarkers.o_Calendar = New PowerMarkersMM9.clsCalendar
            Using o_Answerer As New ModalAnswerer(Function(f) DialogResult.OK)
                o_Host.Command("Active").Execute()
                Assert.Empty(o_Answerer.Seen)
            End Using

            Assert.True(m_Due.Icons.ContainsStockIcon(MmStockIcon.mmStockIconArrowDown))
        End Using
    End Sub

End Class

''' <summary>
''' Sorts dates into buckets relative to the current day: by single days, by weeks starting on
''' Monday, and by months, calendar quarters, calendar years, fiscal years and fiscal quarters, with
''' rolling spans of days, months or years alongside. Each boundary is a read-only property holding
''' a Static local, so it is computed once per object on its first read, starting from Today, which
''' is itself fixed on its first read. A calendar object therefore keeps answering for the day it
''' first ran, and a fresh object is needed after midnight. Bucket tests compare against half-open
''' ranges running from one boundary up to the next. Fiscal boundaries come from FYearHighestIndex,
''' which lazily parses message 383 into name, month and day arrays, with
''' Utilities.o_Options.FYearIndex choosing the entry.
''' </summary>
Friend Class clsCalendar
''' <summary>
''' Together these make 30 December 1899, the value NullDate returns and IsADate treats as meaning
''' that no date was given.
''' </summary>
Private Const N_NullDateYear As Integer = 1899
Private Const N_NullDateMonth As Integer = 12
Private Const N_NullDateDay As Integer = 30
''' <summary>
''' Used by both the calendar and fiscal quarter boundaries; the quarter after next starts six
''' months on, which is why those properties add 6 directly.
''' </summary>
Private Const N_MonthsInQuarter As Integer = 3
''' <summary>
''' Indexed by DayOfWeek (Sunday = 0) to give the days back to the Monday of the current week. For a
''' Wednesday, index 3 gives -2; a Sunday goes back six days to the Monday before it.
''' </summary>
Private i_WeekStartDay() As Integer = {-6, 0, -1, -2, -3, -4, -5}
''' <summary>
''' Indexed by month number 1 to 12 to give the first month of that month's calendar quarter. Slot 0
''' is never read because Month starts at 1. May (5) maps to 4, so its quarter starts in April.
''' </summary>
Private i_QuarterMonths() As Integer = {0, 1, 1, 1, 4, 4, 4, 7, 7, 7, 10, 10, 10}
'' Fiscal year-related
Private i__FYearCount As Integer = 0
''' <summary>
''' Parallel arrays with one entry per fiscal year definition, sized and filled together by
''' FYearHighestIndex. The count field holds how many entries they have, and it stays 0 until a
''' parse finds a complete group.
''' </summary>
Private s__FYearNames() As String
Private i__FYearDays() As Integer
Private i__FYearMonths() As Integer

''' <summary>
''' Returns an integer within i_Min to i_Max, and falls back to i_Min when the text is not numeric
''' or the value lies outside the range; "13" with range 1 to 12 gives 1. CInt rounds a fractional
''' value before the range check.
''' </summary>
Private Function f_ToInt(ByVal s_String As String, _
                ByVal i_Min As Integer, _
                ByVal i_Max As Integer) _
                As Integer
        Dim i_Result As Integer

        i_Result = i_Min
        If IsNumeric(s_String) Then
            Dim i_Value As Integer

            i_Value = CInt(s_String)
            If i_Value >= i_Min And i_Value <= i_Max Then
                i_Result = i_Value
            End If
        End If

        f_ToInt = i_Result
End Function

Private Function f_FYearMonth() As Integer
        Dim i_Result As Integer

        i_Result = 1
        ' The empty Then branch keeps the default month of 1 when there are no options or when the
        ' chosen index is past the last parsed entry.
        If Utilities.o_Options Is Nothing OrElse FYearHighestIndex < Utilities.o_Options.FYearIndex Then
        Else
            ' Reading FYearHighestIndex above loads the arrays, also in a calendar made anew after
            ' the date changed. Without options the fiscal year starts in January.
            i_Result = i__FYearMonths(Utilities.o_Options.FYearIndex)
        End If

        f_FYearMonth = i_Result
End Function

''' <summary>
''' Does the same lookup as f_FYearMonth, but for the starting day, with day 1 as the fallback.
''' </summary>
Private Function f_FYearDay() As Integer
        Dim i_Result As Integer

        i_Result = 1
        If Utilities.o_Options Is Nothing OrElse FYearHighestIndex < Utilities.o_Options.FYearIndex Then
        Else
            i_Result = i__FYearDays(Utilities.o_Options.FYearIndex)
        End If

        f_FYearDay = i_Result
End Function


''' <summary>
''' Parses the fiscal year table on its first read and returns the last valid index, so -1 means
''' that no entries exist.
''' </summary>
Friend ReadOnly Property FYearHighestIndex() As Integer
    Get
        ' When message 383 yields no complete group, the count stays 0, so every later read parses
        ' the message again and still returns -1.
        If i__FYearCount = 0 Then
            Dim s_YearNames As String
            Dim s_Array() As String
            Dim i_Index As Integer

            s_YearNames = Utilities.f_GetMessage(383)
            ' The message is a pipe-separated list read in groups of four fields: name, start
            ' month, start day, and a fourth field that is never read.
            s_Array = s_YearNames.Split("|"c)
            ' Clearing the arrays first lets ReDim Preserve grow them from nothing.
            s__FYearNames = Nothing
            i__FYearDays = Nothing
            i__FYearMonths = Nothing
            ' Stepping only as far as Length - 4 keeps complete groups alone. Ten fields give
            ' indexes 0 and 4, which make two entries, and the last two fields are dropped.
            For i_Index = 0 To s_Array.Length - 4 Step 4
                ReDim Preserve s__FYearNames(i__FYearCount)
                ReDim Preserve i__FYearDays(i__FYearCount)
                ReDim Preserve i__FYearMonths(i__FYearCount)
                s__FYearNames(i__FYearCount) = s_Array(i_Index + 0)
                ' Through f_ToInt, a month outside 1 to 12 or a day outside 1 to 31 becomes 1.
                i__FYearMonths(i__FYearCount) = f_ToInt(s_Array(i_Index + 1), 1, 12)
                i__FYearDays(i__FYearCount) = f_ToInt(s_Array(i_Index + 2), 1, 31)
                i__FYearCount = i__FYearCount + 1
            Next i_Index
        End If

        FYearHighestIndex = (i__FYearCount - 1)
    End Get
End Property

''' <summary>
''' As the default property, calendar(i) gives the name of fiscal year entry i. Indexes below 0 or
''' above FYearHighestIndex return the text "Out of range" instead of raising an error.
''' </summary>
Default Friend ReadOnly Property FYearName(ByVal i_Index As Integer) As String
    Get
        Dim s_Result As String

        If Not (i_Index < 0 OrElse i_Index > FYearHighestIndex) Then
            s_Result = s__FYearNames(i_Index)
        Else
            s_Result = "Out of range"
        End If

        FYearName = s_Result
    End Get
End Property

Friend ReadOnly Property NullDate() As Date
    Get
        ' Static locals in an instance property keep one value per clsCalendar object, computed on
        ' the first read; every boundary property below relies on this.
        Static d_Date As Date = DateSerial(N_NullDateYear, _
            N_NullDateMonth, N_NullDateDay)

        NullDate = d_Date
    End Get
End Property

Friend ReadOnly Property IsADate(ByVal d_Date As Date) As Boolean
    Get
        ' Compares the whole value, so only exactly midnight on the null date counts as no date.
        IsADate = Not d_Date = NullDate
    End Get
End Property

Friend ReadOnly Property IsPastDay(ByVal d_Date As Date) As Boolean
    Get
        ' Tests for a date strictly before midnight yesterday, so yesterday itself is not a past
        ' day here, while IsPast does count it.
        IsPastDay = d_Date < Yesterday()
    End Get
End Property

Friend ReadOnly Property IsPast(ByVal d_Date As Date) As Boolean
    Get
        ' Today is midnight of the current day, so any time today, even 00:00:01, does not count
        ' as past.
        IsPast = d_Date < Today()
    End Get
End Property

Friend ReadOnly Property Yesterday() As Date
    Get
        Static d_Date As Date = Today.AddDays(-1).Date

        Yesterday = d_Date
    End Get
End Property

Friend ReadOnly Property IsYesterday(ByVal d_Date As Date) As Boolean
    Get
        IsYesterday = d_Date = Yesterday()
    End Get
End Property

Friend ReadOnly Property Today() As Date
    Get
        ' Fixed at the first read. An object kept past midnight goes on treating the earlier day
        ' as today, and every boundary derived from it follows along.
        Static d_Date As Date = Now.Date

        Today = d_Date
    End Get
End Property

Friend ReadOnly Property IsToday(ByVal d_Date As Date) As Boolean
    Get
        ' Tests equality with a midnight value, so a date that carries a time of day never counts
        ' as yesterday, today or tomorrow in these checks.
        IsToday = d_Date = Today()
    End Get
End Property

Friend ReadOnly Property Tomorrow() As Date
    Get
        Static d_Date As Date = Today.AddDays(1).Date

        Tomorrow = d_Date
    End Get
End Property

Friend ReadOnly Property IsTomorrow(ByVal d_Date As Date) As Boolean
    Get
        IsTomorrow = d_Date = Tomorrow()
    End Get
End Property

Friend ReadOnly Property IsFuture(ByVal d_Date As Date) As Boolean
    Get
        ' Any time later than midnight today counts, including times later today; IsFutureDay
        ' instead needs a value after midnight tomorrow.
        IsFuture = d_Date > Today()
    End Get
End Property

Friend ReadOnly Property IsFutureDay(ByVal d_Date As Date) As Boolean
    Get
        IsFutureDay = d_Date > Tomorrow()
    End Get
End Property

''' <summary>
''' Tests whether a date lies in a rolling span of days counted from today, with both ends included.
''' A positive span looks ahead, a negative one looks back, and zero matches only today's midnight.
''' </summary>
Friend ReadOnly Property IsInXDays(ByVal d_Date As Date, ByVal i_Span As Double) _
        As Boolean
    Get
        ' The last span and its end date are cached per object, starting from a span of 3, and are
        ' computed again only when a caller passes a different span.
        Static i_LastSpan As Double = 3
        Static d_LastDate As Date = Today.AddDays(i_LastSpan).Date

        If Not i_Span = i_LastSpan Then
            i_LastSpan = i_Span
            ' AddDays takes the fractional span and .Date then truncates it. A span of 2.5 ends
            ' two days ahead, while -2.5 lands at noon three days back and so reaches a full three
            ' days back.
            d_LastDate = Today.AddDays(i_LastSpan).Date
        End If
        If i_LastSpan > 0 Then
            ' With a span of 7 and today 10 March, dates from 10 March through midnight on 17
            ' March pass; a later time on 17 March fails.
            IsInXDays = d_Date >= Today() And d_Date <= d_LastDate
        ElseIf i_Span < 0 Then
            IsInXDays = d_Date <= Today() And d_Date >= d_LastDate
        Else
            IsInXDays = IsToday(d_Date)
        End If

    End Get
End Property

Private ReadOnly Property WeekL1Start() As Date
    Get
        Static d_Date As Date = WeekStart.AddDays(-7).Date

        WeekL1Start = d_Date
    End Get
End Property

Private ReadOnly Property WeekStart() As Date
    Get
        ' Adds the offset from i_WeekStartDay, so weeks run from Monday through Sunday.
        Static d_Date As Date = Today.AddDays(i_WeekStartDay(Today.DayOfWeek)).Date

        WeekStart = d_Date
    End Get
End Property

Private ReadOnly Property WeekN1Start() As Date
    Get
        Static d_Date As Date = WeekStart.AddDays(7).Date

        WeekN1Start = d_Date
    End Get
End Property

Private ReadOnly Property WeekN2Start() As Date
    Get
        Static d_Date As Date = WeekStart.AddDays(14).Date

        WeekN2Start = d_Date
    End Get
End Property

''' <summary>
''' The week tests use half-open ranges from one Monday up to the next, so each date falls into
''' exactly one of the five week buckets.
''' </summary>
Friend ReadOnly Property IsPastWeek(ByVal d_Date As Date) As Boolean
    Get
        IsPastWeek = d_Date < WeekL1Start()
    End Get
End Property

Friend ReadOnly Property IsLastWeek(ByVal d_Date As Date) As Boolean
    Get
        IsLastWeek = d_Date >= WeekL1Start() AndAlso d_Date < WeekStart()
    End Get
End Property

Friend ReadOnly Property IsThisWeek(ByVal d_Date As Date) As Boolean
    Get
        IsThisWeek = d_Date >= WeekStart() AndAlso d_Date < WeekN1Start()
    End Get
End Property

Friend ReadOnly Property IsNextWeek(ByVal d_Date As Date) As Boolean
    Get
        IsNextWeek = d_Date >= WeekN1Start() AndAlso d_Date < WeekN2Start()
    End Get
End Property

Friend ReadOnly Property IsFutureWeek(ByVal d_Date As Date) As Boolean
    Get
        IsFutureWeek = d_Date >= WeekN2Start()
    End Get
End Property

Private ReadOnly Property MonthL1Start() As Date
    Get
        ' Taking AddMonths from the 1st never has to clamp to the end of a shorter month.
        Static d_Date As Date = MonthStart.AddMonths(-1).Date

        MonthL1Start = d_Date
    End Get
End Property

Private ReadOnly Property MonthStart() As Date
    Get
        ' Steps back Day - 1 days to reach the 1st; on the 17th this adds -16.
        Static d_Date As Date = Today.AddDays(1 - Today.Day).Date

        MonthStart = d_Date
    End Get
End Property

Private ReadOnly Property MonthN1Start() As Date
    Get
        Static d_Date As Date = MonthStart.AddMonths(1).Date

        MonthN1Start = d_Date
    End Get
End Property

Private ReadOnly Property MonthN2Start() As Date
    Get
        Static d_Date As Date = MonthStart.AddMonths(2).Date

        MonthN2Start = d_Date
    End Get
End Property

''' <summary>
''' The month buckets follow the same half-open pattern as the weeks, with each range ending at the
''' 1st of the following month.
''' </summary>
Friend ReadOnly Property IsPastMonth(ByVal d_Date As Date) As Boolean
    Get
        IsPastMonth = d_Date < MonthL1Start()
    End Get
End Property

Friend ReadOnly Property IsLastMonth(ByVal d_Date As Date) As Boolean
    Get
        IsLastMonth = d_Date >= MonthL1Start() AndAlso d_Date < MonthStart()
    End Get
End Property

Friend ReadOnly Property IsThisMonth(ByVal d_Date As Date) As Boolean
    Get
        IsThisMonth = d_Date >= MonthStart() AndAlso d_Date < MonthN1Start()
    End Get
End Property

Friend ReadOnly Property IsNextMonth(ByVal d_Date As Date) As Boolean
    Get
        IsNextMonth = d_Date >= MonthN1Start() AndAlso d_Date < MonthN2Start()
    End Get
End Property

Friend ReadOnly Property IsFutureMonth(ByVal d_Date As Date) As Boolean
    Get
        IsFutureMonth = d_Date >= MonthN2Start()
    End Get
End Property

''' <summary>
''' Works like IsInXDays but counts in months. AddMonths clamps to the end of a shorter month, so
''' from 31 January a span of 1 ends on the last day of February.
''' </summary>
Friend ReadOnly Property IsInXMonths(ByVal d_Date As Date, ByVal i_Span As Integer) _
        As Boolean
    Get
        Static i_LastSpan As Integer = 3
        Static d_LastDate As Date = Today.AddMonths(i_LastSpan).Date

        If Not i_Span = i_LastSpan Then
            i_LastSpan = i_Span
            d_LastDate = Today.AddMonths(i_LastSpan).Date
        End If

        If i_LastSpan > 0 Then
            IsInXMonths = d_Date >= Today() And d_Date <= d_LastDate
        ElseIf i_Span < 0 Then
            IsInXMonths = d_Date <= Today() And d_Date >= d_LastDate
        Else
            IsInXMonths = IsToday(d_Date)
        End If
    End Get
End Property

Private ReadOnly Property QuarterL1Start() As Date
    Get
        Static d_Date As Date = QuarterStart.AddMonths(-N_MonthsInQuarter).Date

        QuarterL1Start = d_Date
    End Get
End Property

Private ReadOnly Property QuarterStart() As Date
    Get
        ' Moves to the 1st of this month, then back by the months since the quarter began. On 20
        ' May, i_QuarterMonths gives 4, so it moves back one month to 1 April.
        Static d_Date As Date = Today.AddDays(1 - Today.Day) _
            .AddMonths(i_QuarterMonths(Today.Month) - Today.Month)

        QuarterStart = d_Date
    End Get
End Property

Private ReadOnly Property QuarterN1Start() As Date
    Get
        Static d_Date As Date = QuarterStart.AddMonths(N_MonthsInQuarter).Date

        QuarterN1Start = d_Date
    End Get
End Property

Private ReadOnly Property QuarterN2Start() As Date
    Get
        ' Six months on is two quarters ahead, which is where next quarter ends.
        Static d_Date As Date = QuarterStart.AddMonths(6).Date

        QuarterN2Start = d_Date
    End Get
End Property

Friend ReadOnly Property IsPastQuarter(ByVal d_Date As Date) As Boolean
    Get
        IsPastQuarter = d_Date < QuarterL1Start()
    End Get
End Property

Friend ReadOnly Property IsLastQuarter(ByVal d_Date As Date) As Boolean
    Get
        IsLastQuarter = d_Date >= QuarterL1Start() AndAlso d_Date < QuarterStart()
    End Get
End Property

Friend ReadOnly Property IsThisQuarter(ByVal d_Date As Date) As Boolean
    Get
        IsThisQuarter = d_Date >= QuarterStart() AndAlso d_Date < QuarterN1Start()
    End Get
End Property

Friend ReadOnly Property IsNextQuarter(ByVal d_Date As Date) As Boolean
    Get
        IsNextQuarter = d_Date >= QuarterN1Start() AndAlso d_Date < QuarterN2Start()
    End Get
End Property

Friend ReadOnly Property IsFutureQuarter(ByVal d_Date As Date) As Boolean
    Get
        IsFutureQuarter = d_Date >= QuarterN2Start()
    End Get
End Property

Private ReadOnly Property YearL1Start() As Date
    Get
        Static d_Date As Date = YearStart.AddYears(-1).Date

        YearL1Start = d_Date
    End Get
End Property

Private ReadOnly Property YearStart() As Date
    Get
        ' Goes back Month - 1 months from the 1st of this month, which lands on 1 January.
        Static d_Date As Date = MonthStart.AddMonths(1 - MonthStart.Month).Date

        YearStart = d_Date
    End Get
End Property

Private ReadOnly Property YearN1Start() As Date
    Get
        Static d_Date As Date = YearStart.AddYears(1).Date

        YearN1Start = d_Date
    End Get
End Property

Private ReadOnly Property YearN2Start() As Date
    Get
        Static d_Date As Date = YearStart.AddYears(2).Date

        YearN2Start = d_Date
    End Get
End Property

Friend ReadOnly Property IsPastYear(ByVal d_Date As Date) As Boolean
    Get
        IsPastYear = d_Date < YearL1Start()
    End Get
End Property

Friend ReadOnly Property IsLastYear(ByVal d_Date As Date) As Boolean
    Get
        IsLastYear = d_Date >= YearL1Start() AndAlso d_Date < YearStart()
    End Get
End Property

Friend ReadOnly Property IsThisYear(ByVal d_Date As Date) As Boolean
    Get
        IsThisYear = d_Date >= YearStart() AndAlso d_Date < YearN1Start()
    End Get
End Property

Friend ReadOnly Property IsNextYear(ByVal d_Date As Date) As Boolean
    Get
        IsNextYear = d_Date >= YearN1Start() AndAlso d_Date < YearN2Start()
    End Get
End Property

Friend ReadOnly Property IsFutureYear(ByVal d_Date As Date) As Boolean
    Get
        IsFutureYear = d_Date >= YearN2Start()
    End Get
End Property

''' <summary>
''' Tests a rolling span in whole years, with its own cache. From 29 February a span of 1 ends on 28
''' February, because AddYears clamps.
''' </summary>
Friend ReadOnly Property IsInXYears(ByVal d_Date As Date, ByVal i_Span As Integer) _
        As Boolean
    Get
        Static i_LastSpan As Integer = 3
        Static d_LastDate As Date = Today.AddYears(i_LastSpan).Date

        If Not i_Span = i_LastSpan Then
            i_LastSpan = i_Span
            d_LastDate = Today.AddYears(i_LastSpan).Date
        End If
        If i_LastSpan > 0 Then
            IsInXYears = d_Date >= Today() And d_Date <= d_LastDate
        ElseIf i_Span < 0 Then
            IsInXYears = d_Date <= Today() And d_Date >= d_LastDate
        Else
            IsInXYears = IsToday(d_Date)
        End If
    End Get
End Property

Private ReadOnly Property FYearL1Start() As Date
    Get
        Static d_Date As Date = FYearStart.AddYears(-1).Date

        FYearL1Start = d_Date
    End Get
End Property

Private ReadOnly Property FYearStart() As Date
    Get
        ' Computed once per object, so a later change of options does not move the fiscal
        ' boundaries until a new calendar object is made.
        Static d_Date As Date = f_FYearStart()

        FYearStart = d_Date
    End Get
End Property

Private Function f_FYearStart() As Date
        Dim d_Date As Date

        ' Counts forward from 1 January by month - 1 months and day - 1 days, so month 4 and day 6
        ' give 6 April. A day past the end of the month spills into the next month: month 4 with
        ' day 31 gives 1 May.
        d_Date = YearStart.AddMonths(f_FYearMonth - 1).AddDays(f_FYearDay - 1).Date
        ' If that date has not come yet, the fiscal year began a year earlier. With a 6 April
        ' start and today 1 February, the start is 6 April of last year, so the result is never
        ' after today and is within a year of it.
        If Today() < d_Date Then
            d_Date = d_Date.AddYears(-1).Date
        End If

        f_FYearStart = d_Date
End Function

Private ReadOnly Property FYearN1Start() As Date
    Get
        Static d_Date As Date = FYearStart.AddYears(1).Date

        FYearN1Start = d_Date
    End Get
End Property

Private ReadOnly Property FYearN2Start() As Date
    Get
        Static d_Date As Date = FYearStart.AddYears(2).Date

        FYearN2Start = d_Date
    End Get
End Property

Friend ReadOnly Property IsPastFYear(ByVal d_Date As Date) As Boolean
    Get
        IsPastFYear = d_Date < FYearL1Start()
    End Get
End Property

Friend ReadOnly Property IsLastFYear(ByVal d_Date As Date) As Boolean
    Get
        IsLastFYear = d_Date >= FYearL1Start() AndAlso d_Date < FYearStart()
    End Get
End Property

Friend ReadOnly Property IsThisFYear(ByVal d_Date As Date) As Boolean
    Get
        IsThisFYear = d_Date >= FYearStart() AndAlso d_Date < FYearN1Start()
    End Get
End Property

Friend ReadOnly Property IsNextFYear(ByVal d_Date As Date) As Boolean
    Get
        IsNextFYear = d_Date >= FYearN1Start() AndAlso d_Date < FYearN2Start()
    End Get
End Property

Friend ReadOnly Property IsFutureFYear(ByVal d_Date As Date) As Boolean
    Get
        IsFutureFYear = d_Date >= FYearN2Start()
    End Get
End Property

Private ReadOnly Property FQuarterL1Start() As Date
    Get
        Static d_Date As Date = FQuarterStart.AddMonths(-N_MonthsInQuarter).Date

        FQuarterL1Start = d_Date
    End Get
End Property

Private ReadOnly Property FQuarterStart() As Date
    Get
        Static d_Date As Date = f_FQuarterStart()

        FQuarterStart = d_Date
    End Get
End Property

''' <summary>
''' Finds the fiscal quarter that holds today by walking forward from the fiscal year start.
''' </summary>
Private Function f_FQuarterStart() As Date
        Dim d_Date As Date
        Dim i_Quarter As Integer

        d_Date = FYearStart
        ' Each pass advances three months while today is on or past the next boundary, and because
        ' today is less than a year after FYearStart, four passes are enough. With a 6 April start
        ' and today 20 November, it moves to 6 July, then to 6 October, and stops because 6
        ' January is still ahead.
        For i_Quarter = 4 To 1 Step -1
            If Today() >= d_Date.AddMonths(N_MonthsInQuarter) Then
                d_Date = d_Date.AddMonths(N_MonthsInQuarter)
            End If
        Next i_Quarter

        f_FQuarterStart = d_Date
End Function

Private ReadOnly Property FQuarterN1Start() As Date
    Get
        Static d_Date As Date = FQuarterStart.AddMonths(N_MonthsInQuarter).Date

        FQuarterN1Start = d_Date
    End Get
End Property

Private ReadOnly Property FQuarterN2Start() As Date
    Get
        Static d_Date As Date = FQuarterStart.AddMonths(6).Date

        FQuarterN2Start = d_Date
    End Get
End Property

''' <summary>
''' The fiscal quarter buckets use the same half-open pattern, offset from FQuarterStart by whole
''' quarters.
''' </summary>
Friend ReadOnly Property IsPastFQuarter(ByVal d_Date As Date) As Boolean
    Get
        IsPastFQuarter = d_Date < FQuarterL1Start()
    End Get
End Property

Friend ReadOnly Property IsLastFQuarter(ByVal d_Date As Date) As Boolean
    Get
        IsLastFQuarter = d_Date >= FQuarterL1Start() AndAlso d_Date < FQuarterStart()
    End Get
End Property

Friend ReadOnly Property IsThisFQuarter(ByVal d_Date As Date) As Boolean
    Get
        IsThisFQuarter = d_Date >= FQuarterStart() AndAlso d_Date < FQuarterN1Start()
    End Get
End Property

Friend ReadOnly Property IsNextFQuarter(ByVal d_Date As Date) As Boolean
    Get
        IsNextFQuarter = d_Date >= FQuarterN1Start() AndAlso d_Date < FQuarterN2Start()
    End Get
End Property

Friend ReadOnly Property IsFutureFQuarter(ByVal d_Date As Date) As Boolean
    Get
        IsFutureFQuarter = d_Date >= FQuarterN2Start()
    End Get
End Property

''' <summary>
''' Builds a text report of the fixed days and of every week, month, quarter and year boundary
''' through Commons.f_Format. Reading them fills every cache on this object, including the fiscal
''' ones, and that may trigger the parse of the fiscal year table.
''' </summary>
Friend Function Dump(ByVal s_Caption As String) As String
        Dim s_Result As String

        s_Result = Commons.f_Format("clsCalendar() %1%", s_Caption)
        s_Result = s_Result & _
            Commons.f_Format("%n%MonthsInQuarter = %1%", N_MonthsInQuarter.ToString)
        s_Result = s_Result & _
            Commons.f_Format("%n%Yesterday = %1%", Yesterday().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%Today = %1%", Today().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%Tomorrow = %1%", Tomorrow().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%WeekL1Start = %1%", WeekL1Start().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%WeekStart = %1%", WeekStart().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%WeekN1Start = %1%", WeekN1Start().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%WeekN2Start = %1%", WeekN2Start().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%MonthL1Start = %1%", MonthL1Start().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%MonthStart = %1%", MonthStart().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%MonthN1Start = %1%", MonthN1Start().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%MonthN2Start = %1%", MonthN2Start().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%QuarterL1Start = %1%", QuarterL1Start().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%QuarterStart = %1%", QuarterStart().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%QuarterN1Start = %1%", QuarterN1Start().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%QuarterN2Start = %1%", QuarterN2Start().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%FQuarterL1Start = %1%", FQuarterL1Start().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%FQuarterStart = %1%", FQuarterStart().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%FQuarterN1Start = %1%", FQuarterN1Start().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%FQuarterN2Start = %1%", FQuarterN2Start().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%YearL1Start = %1%", YearL1Start().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%YearStart = %1%", YearStart().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%YearN1Start = %1%", YearN1Start().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%YearN2Start = %1%", YearN2Start().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%FYearL1Start = %1%", FYearL1Start().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%FYearStart = %1%", FYearStart().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%FYearN1Start = %1%", FYearN1Start().ToShortDateString)
        s_Result = s_Result & _
            Commons.f_Format("%n%FYearN2Start = %1%", FYearN2Start().ToShortDateString)

        Dump = s_Result
End Function

End Class

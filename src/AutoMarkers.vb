#Region " Option and Import Statements "

Option Strict On
Option Explicit On

#End Region

#Region " AutoMarkers Module "

''' <summary>
''' Parses the rule text typed after a marker's name and tests topics against it. A rule reads
''' "name $ keyword : arg : arg : arg : arg". For example, "Late $ task : duedate : overdue : 3
''' : day" gives the display name "Late" and the fields task, duedate, overdue, 3 and day.
''' </summary>
Friend Module AutoMarkers

#Region " Declarations "


#Region " Constants "

    ''' <summary>
    ''' Number of colon-separated fields in a rule: the keyword in field 0 plus up to four
    ''' arguments. Arrays from f_ConfigureAutoMarker always have exactly this many entries.
    ''' f_GetAutoMarkerStatus reads fixed indexes up to 4, so this value cannot go below 5.
    ''' </summary>
    Friend Const N_MaxAutoFields As Integer = 5

    ''' <summary>
    ''' Either mark makes a field literal. In the hyperlink, text and label rules, quoted text
    ''' is compared case-sensitively and unquoted text ignoring case.
    ''' </summary>
    Private Const T_AutoDelimiter1 As String = "'"
    ''' <summary>
    ''' The doubled quote inside a VB literal is a single " character, so this is a
    ''' one-character string.
    ''' </summary>
    Private Const T_AutoDelimiter2 As String = """"
    ''' <summary>
    ''' f_ConfigureAutoMarker tests for a literal "$" before searching for this prefix with
    ''' IndexOf, so the literal and this constant must change together.
    ''' </summary>
    Friend Const T_AutoMarkerPrefix As String = "$"
    ''' <summary>
    ''' Must stay a single character. The split converts it with CChar, which keeps only the
    ''' first character, while the padding appends the whole string.
    ''' </summary>
    Friend Const T_AutoMarkerSeparator As String = ":"

#Region " Keywords:  Choose [Full,Short] "

    ''' <summary>
    ''' Each keyword has a long and a short spelling. f_TextToEnum trims and lowercases the
    ''' field before matching, so these strings must stay lowercase to be matchable.
    ''' </summary>
    Friend Const T_amk_ActiveLegend As String = "activelegend" '  or al
    ''' <summary>
    ''' Both spellings give amk_ActiveLegend, which only field 0 uses. That rule ignores its
    ''' arguments and asks Utilities.o_ActiveLegends whether the underlying topic is a group legend.
    ''' </summary>
    Friend Const T_amk_ActiveLegend2 As String = "al" '  or "activelegend"
    ''' <summary>
    ''' Used only as a field-0 keyword. The rule returns o.HasAttachments and reads no other field,
    ''' so "$attachment:pdf" behaves exactly like "$attachment".
    ''' </summary>
    Friend Const T_amk_Attachment As String = "attachment" '  or at
    Friend Const T_amk_Attachment2 As String = "at" '  or "attachment"
    ''' <summary>
    ''' Recognised in any field, but only the text rule reads it, in field 1, where it returns
    ''' o.FontBold. As field 0 it makes f_ConfigureAutoMarker return amt_CreateRemove, yet
    ''' f_GetAutoMarkerStatus has no branch for it and the result stays False.
    ''' </summary>
    Friend Const T_amk_Bold As String = "bold" '  or bo
    Friend Const T_amk_Bold2 As String = "bo" '  or "bold"
    ''' <summary>
    ''' Field-0 keyword only. The rule is answered by o.HasTopicBookmark, and every argument after
    ''' it is ignored.
    ''' </summary>
    Friend Const T_amk_Bookmark As String = "bookmark" '  or bm
    Friend Const T_amk_Bookmark2 As String = "bm" '  or "bookmark"
    ''' <summary>
    ''' Field-0 keyword only. o.HasBoundary decides the result, and arguments are not read.
    ''' </summary>
    Friend Const T_amk_Boundary As String = "boundary" '  or bd
    Friend Const T_amk_Boundary2 As String = "bd" '  or "boundary"
    ''' <summary>
    ''' Field-0 keyword only. The result is o.IsBusinessTopic, with fields 1 to 4 ignored.
    ''' </summary>
    Friend Const T_amk_BusinessTopic As String = "businesstopic" '  or bt
    Friend Const T_amk_BusinessTopic2 As String = "bt" '  or "businesstopic"
    ''' <summary>
    ''' Field-0 keyword only, answered by o.IsCalloutTopic. Its short form "co" is distinct from
    ''' "ct" (contains) and "cm" (comments), so one wrong letter selects a different rule.
    ''' </summary>
    Friend Const T_amk_CalloutTopic As String = "callouttopic" '  or co
    Friend Const T_amk_CalloutTopic2 As String = "co" '  or "callouttopic"
    ''' <summary>
    ''' Field-0 keyword only, answered by o.IsCentralTopic. Anything written after it is ignored.
    ''' </summary>
    Friend Const T_amk_CentralTopic As String = "centraltopic" '  or ce
    Friend Const T_amk_CentralTopic2 As String = "ce" '  or "centraltopic"
    ''' <summary>
    ''' Field-0 keyword only, answered by o.HasReviewComments. It is separate from the notes
    ''' keyword, which tests o.HasNotesText.
    ''' </summary>
    Friend Const T_amk_Comments As String = "comments" '  or cm
    Friend Const T_amk_Comments2 As String = "cm" '  or "comments"
    ''' <summary>
    ''' Read only in field 1 of a task rule, where "$task:complete" calls o.IsCompleteTask. As field
    ''' 0 it has no branch, so the marker never matches.
    ''' </summary>
    Friend Const T_amk_Complete As String = "complete" '  or cp
    Friend Const T_amk_Complete2 As String = "cp" '  or "complete"
    ''' <summary>
    ''' The long spelling is "constrip", so typing the full word "controlstrip" is not recognised
    ''' and yields amk_StringValue. Only field 0 uses this keyword, and the result is
    ''' o.HasControlStrip.
    ''' </summary>
    Friend Const T_amk_ControlStrip As String = "constrip" '  or cs
    Friend Const T_amk_ControlStrip2 As String = "cs" '  or "constrip"
    ''' <summary>
    ''' An operator word. The hyperlink, resources, text, key and label rules read it from field 1,
    ''' and "$task:resources" reads it from field 2. In every case the value to search for sits in
    ''' the next field.
    ''' </summary>
    Friend Const T_amk_Contains As String = "contains" '  or ct
    Friend Const T_amk_Contains2 As String = "ct" '  or "contains"
    ''' <summary>
    ''' Field 0 of the top-level either-date rule, or field 1 after "task". The singular form
    ''' accepts a match on either the due date or the start date, whereas "dates" needs both.
    ''' </summary>
    Friend Const T_amk_Date As String = "date" '  or dt
    Friend Const T_amk_Date2 As String = "dt" '  or "date"
    ''' <summary>
    ''' Field 0 of the top-level both-dates rule, or field 1 after "task". Every test under it must
    ''' hold for the due date and for the start date together.
    ''' </summary>
    Friend Const T_amk_Dates As String = "dates" '  or ds
    Friend Const T_amk_Dates2 As String = "ds" '  or "dates"
    ''' <summary>
    ''' A unit word. After past or future it selects the Day variant of the calendar test. After
    ''' last, this or next it gives the same test as yesterday, today or tomorrow. After a count it
    ''' calls IsInXDays with the count unchanged.
    ''' </summary>
    Friend Const T_amk_Day As String = "day" '  or dy
    Friend Const T_amk_Day2 As String = "dy" '  or "day"
    ''' <summary>
    ''' Field 0 of the top-level due-date rule, or field 1 after "task". Its qualifiers follow in
    ''' the next field, one place later in the task form.
    ''' </summary>
    Friend Const T_amk_DueDate As String = "duedate" '  or dd
    Friend Const T_amk_DueDate2 As String = "dd" '  or "duedate"
    ''' <summary>
    ''' As field 0 it tests o.HasDuration. After "task" it sits in field 1, and a field 2 of "none"
    ''' switches the test to o.NoTaskDuration.
    ''' </summary>
    Friend Const T_amk_Duration As String = "duration" '  or du
    Friend Const T_amk_Duration2 As String = "du" '  or "duration"
    ''' <summary>
    ''' Only field 1 of the hyperlink rule reads this link kind. The address is compared with each
    ''' entry of Utilities.s_EmailLinkPrefixes, ignoring case.
    ''' </summary>
    Friend Const T_amk_Email As String = "email" '  or em
    Friend Const T_amk_Email2 As String = "em" '  or "email"
    ''' <summary>
    ''' An operator word with the same field layout as contains. The value in the following field is
    ''' matched against the end of the address, resource text, topic text or label.
    ''' </summary>
    Friend Const T_amk_EndsWith As String = "endswith" '  or ew
    Friend Const T_amk_EndsWith2 As String = "ew" '  or "endswith"
    ''' <summary>
    ''' A link kind read in field 1 of the hyperlink rule. The answer comes from o.HyperlinkIsFile
    ''' rather than from inspecting the address text.
    ''' </summary>
    Friend Const T_amk_File As String = "file" '  or fl
    Friend Const T_amk_File2 As String = "fl" '  or "file"
    ''' <summary>
    ''' Field-0 keyword only. The rule returns o.HasFillColor, unless the marker belongs to the
    ''' fill-colour group type, in which case it never matches.
    ''' </summary>
    Friend Const T_amk_FillColor As String = "fillcolor" '  or fc
    Friend Const T_amk_FillColor2 As String = "fc" '  or "fillcolor"
    ''' <summary>
    ''' As field 0, the rule returns o.IsFloatingTopic and ignores its arguments. Changing "ft" here
    ''' also changes how "$startdate:ft" is read, since the date branches list amk_FloatingTopic
    ''' next to amk_Future.
    ''' </summary>
    Friend Const T_amk_FloatingTopic As String = "floatingtopic" '  or ft
    Friend Const T_amk_FloatingTopic2 As String = "ft" '  or "floatingtopic"
    ''' <summary>
    ''' A link kind read in field 1 of the hyperlink rule. The result is o.HyperlinkIsFolder,
    ''' regardless of the address text.
    ''' </summary>
    Friend Const T_amk_Folder As String = "folder" '  or fd
    Friend Const T_amk_Folder2 As String = "fd" '  or "folder"
    ''' <summary>
    ''' Field-0 keyword only. The rule returns o.HasTextColor, unless the marker belongs to the
    ''' font-colour group type. Its short form is "fn", not "fc", which fill colour uses.
    ''' </summary>
    Friend Const T_amk_FontColor As String = "fontcolor" '  or fn
    Friend Const T_amk_FontColor2 As String = "fn" '  or "fontcolor"
    ''' <summary>
    ''' Field-0 keyword only, answered by o.HasFrame. Arguments are ignored.
    ''' </summary>
    Friend Const T_amk_Frame As String = "frame" '  or fr
    Friend Const T_amk_Frame2 As String = "fr" '  or "frame"
    ''' <summary>
    ''' Only the full word "future" reaches amk_Future. f_TextToEnum never returns it for this short
    ''' form, because it resolves "ft" earlier.
    ''' </summary>
    Friend Const T_amk_Future As String = "future" '  or ft
    Friend Const T_amk_Future2 As String = "ft" '  or "future"
    ''' <summary>
    ''' A fiscal-year unit, accepted only after past, future, last, this and next. The count forms
    ''' list only day, week, month and year, so "$duedate:2:fyear" gives False.
    ''' </summary>
    Friend Const T_amk_FYear As String = "fyear" '  or fy
    Friend Const T_amk_FYear2 As String = "fy" '  or "fyear"
    ''' <summary>
    ''' A fiscal-quarter unit with the same placement rules as fyear. It is valid after past,
    ''' future, last, this and next, but not after a count.
    ''' </summary>
    Friend Const T_amk_FQuarter As String = "fquarter" '  or fq
    Friend Const T_amk_FQuarter2 As String = "fq" '  or "fquarter"
    ''' <summary>
    ''' Field 0 of the hyperlink rule. Field 1 then holds a link kind, an operator, or the whole
    ''' address to match.
    ''' </summary>
    Friend Const T_amk_Hyperlink As String = "hyperlink" '  or hl
    Friend Const T_amk_Hyperlink2 As String = "hl" '  or "hyperlink"
    ''' <summary>
    ''' Field-0 keyword only, answered by o.HasImage. Arguments are ignored.
    ''' </summary>
    Friend Const T_amk_Image As String = "image" '  or im
    Friend Const T_amk_Image2 As String = "im" '  or "image"
    ''' <summary>
    ''' Read only in field 1 after "task", where it calls o.IsIncompleteTask.
    ''' </summary>
    Friend Const T_amk_Incomplete As String = "incomplete" '  or ic
    Friend Const T_amk_Incomplete2 As String = "ic" '  or "incomplete"
    ''' <summary>
    ''' The only keyword without a two-letter alias. In the key rule, this operator is also the mode
    ''' used when field 1 holds a plain value rather than an operator.
    ''' </summary>
    Friend Const T_amk_Is As String = "is"
    ''' <summary>
    ''' Read only as field 1 of the text rule, where it returns o.FontItalic. As a first field it
    ''' has no branch.
    ''' </summary>
    Friend Const T_amk_Italic As String = "italic" '  or it
    Friend Const T_amk_Italic2 As String = "it" '  or "italic"
    ''' <summary>
    ''' Field 0 of a key rule. Field 1 is an operator or the value itself, and the actual lookup is
    ''' delegated to the three-argument form of o.Text.
    ''' </summary>
    Friend Const T_amk_Key As String = "key" '  or ky
    Friend Const T_amk_Key2 As String = "ky" '  or "key"
    ''' <summary>
    ''' Field 0 of the label rule. Nothing matches unless o.HasTopicLabel is True; after that, field
    ''' 1 holds an operator or the whole label.
    ''' </summary>
    Friend Const T_amk_Label As String = "label" '  or lb
    Friend Const T_amk_Label2 As String = "lb" '  or "label"
    ''' <summary>
    ''' A period qualifier for the date rules. It needs a unit in the next field: "last:week" calls
    ''' IsLastWeek, and "last:day" tests yesterday.
    ''' </summary>
    Friend Const T_amk_Last As String = "last" '  or ls
    Friend Const T_amk_Last2 As String = "ls" '  or "last"
    ''' <summary>
    ''' Field-0 keyword whose numeric argument in field 1 is compared with o.Level. "$level:2"
    ''' matches a topic whose level is 2.
    ''' </summary>
    Friend Const T_amk_Level As String = "level" '  or lv
    Friend Const T_amk_Level2 As String = "lv" '  or "level"
    ''' <summary>
    ''' Field-0 keyword only, answered by o.IsMainTopic. Arguments are ignored.
    ''' </summary>
    Friend Const T_amk_MainTopic As String = "maintopic" '  or ma
    Friend Const T_amk_MainTopic2 As String = "ma" '  or "maintopic"
    ''' <summary>
    ''' A period qualifier that needs a unit in the next field. "next:day" gives the same test as
    ''' tomorrow, and "next:month" calls IsNextMonth.
    ''' </summary>
    Friend Const T_amk_Next As String = "next" '  or nx
    Friend Const T_amk_Next2 As String = "nx" '  or "next"
    ''' <summary>
    ''' Because the short form is "no", a field holding just that word is read as none. Only the
    ''' date rules and the task duration, resources and priority rules check for it. Elsewhere it is
    ''' stored like any other value.
    ''' </summary>
    Friend Const T_amk_None As String = "none" '  or no
    Friend Const T_amk_None2 As String = "no" '  or "none"
    ''' <summary>
    ''' Field-0 keyword only. The rule tests o.HasNotesText, that is, whether notes text is present,
    ''' not what it says.
    ''' </summary>
    Friend Const T_amk_Notes As String = "notes" '  or nt
    Friend Const T_amk_Notes2 As String = "nt" '  or "notes"
    ''' <summary>
    ''' Read only in field 2 of the task date rules. An optional count and unit follow in fields 3
    ''' and 4.
    ''' </summary>
    Friend Const T_amk_Overdue As String = "overdue" '  or od
    Friend Const T_amk_Overdue2 As String = "od" '  or "overdue"
    ''' <summary>
    ''' The full spelling is "part", not "parttask", so "parttask" is not recognised. In field 1
    ''' after "task" it calls o.IsPartTask.
    ''' </summary>
    Friend Const T_amk_PartTask As String = "part" '  or pt
    Friend Const T_amk_PartTask2 As String = "pt" '  or "part"
    ''' <summary>
    ''' A period qualifier. Without a unit, or with an unrecognised one, the date rules fall back to
    ''' plain IsPast. With a unit, they call the matching IsPastX test.
    ''' </summary>
    Friend Const T_amk_Past As String = "past" '  or ps
    Friend Const T_amk_Past2 As String = "ps" '  or "past"
    ''' <summary>
    ''' As field 0 it tests o.HasPriority only. After "task" it sits in field 1, and a field 2 of
    ''' "none" asks for o.NoTaskPriority.
    ''' </summary>
    Friend Const T_amk_Priority As String = "priority" '  or pr
    Friend Const T_amk_Priority2 As String = "pr" '  or "priority"
    ''' <summary>
    ''' As field 0 the rule returns o.HasRelationships and reads no arguments.
    ''' </summary>
    Friend Const T_amk_Relationship As String = "relationship" '  or rl
    Friend Const T_amk_Relationship2 As String = "rl" '  or "relationship"
    ''' <summary>
    ''' As field 0 it tests presence, or applies an operator from field 1 to o.Resources. After
    ''' "task" it moves to field 1, with the operator in field 2.
    ''' </summary>
    Friend Const T_amk_Resources As String = "resources" '  or rs
    Friend Const T_amk_Resources2 As String = "rs" '  or "resources"
    ''' <summary>
    ''' Field 0 of the top-level start-date rule, or field 1 after "task". Its qualifier is in the
    ''' following field.
    ''' </summary>
    Friend Const T_amk_StartDate As String = "startdate" '  or sd
    Friend Const T_amk_StartDate2 As String = "sd" '  or "startdate"
    ''' <summary>
    ''' Declared apart from its short form "sw", which comes after the started constants. The order
    ''' of the constants has no effect on matching.
    ''' </summary>
    Friend Const T_amk_StartsWith As String = "startswith"
    ''' <summary>
    ''' Read only in field 1 after "task", where it calls o.IsStartedTask. "st" is its short form,
    ''' and "sw" belongs to startswith.
    ''' </summary>
    Friend Const T_amk_Started As String = "started" '  or st
    Friend Const T_amk_Started2 As String = "st" '  or "started"
    Friend Const T_amk_StartsWith2 As String = "sw" '  or "startswith"
    ''' <summary>
    ''' Read only as field 1 of the text rule, where it returns o.FontStrikethrough. Its short form
    ''' is "so".
    ''' </summary>
    Friend Const T_amk_Strikethrough As String = "strikethrough" '  or so
    Friend Const T_amk_Strikethrough2 As String = "so" '  or "strikethrough"
    ''' <summary>
    ''' Field-0 keyword only, answered by o.IsSummaryTopic. Arguments are ignored.
    ''' </summary>
    Friend Const T_amk_SummaryTopic As String = "summarytopic" '  or su
    Friend Const T_amk_SummaryTopic2 As String = "su" '  or "summarytopic"
    ''' <summary>
    ''' Field 0 of every task rule. Field 1 selects the task property, and later fields hold that
    ''' property's qualifiers and counts.
    ''' </summary>
    Friend Const T_amk_Task As String = "task" '  or tk
    Friend Const T_amk_Task2 As String = "tk" '  or "task"
    ''' <summary>
    ''' Field 0 of the text rule. Field 1 is a font flag, an operator, or the whole text to compare.
    ''' </summary>
    Friend Const T_amk_Text As String = "text" '  or tx
    Friend Const T_amk_Text2 As String = "tx" '  or "text"
    ''' <summary>
    ''' A period qualifier that needs a unit. "this:day" gives the same test as today, and
    ''' "this:week" calls IsThisWeek.
    ''' </summary>
    Friend Const T_amk_This As String = "this" '  or th
    Friend Const T_amk_This2 As String = "th" '  or "this"
    ''' <summary>
    ''' A unit word. After a count it calls IsInXMonths with the count itself, without conversion to
    ''' days.
    ''' </summary>
    Friend Const T_amk_Month As String = "month" '  or mo
    Friend Const T_amk_Month2 As String = "mo" '  or "month"
    ''' <summary>
    ''' A unit word accepted after past, future, last, this and next. The count forms do not list
    ''' it.
    ''' </summary>
    Friend Const T_amk_Quarter As String = "quarter" '  or qt
    Friend Const T_amk_Quarter2 As String = "qt" '  or "quarter"
    ''' <summary>
    ''' A single-day qualifier that takes no unit. Anything written after it is ignored.
    ''' </summary>
    Friend Const T_amk_Today As String = "today" '  or td
    Friend Const T_amk_Today2 As String = "td" '  or "today"
    ''' <summary>
    ''' A single-day qualifier that takes no unit. The date rules call IsTomorrow with the relevant
    ''' date.
    ''' </summary>
    Friend Const T_amk_Tomorrow As String = "tomorrow" '  or tm
    Friend Const T_amk_Tomorrow2 As String = "tm" '  or "tomorrow"
    ''' <summary>
    ''' Only meaningful as field 1 of a hyperlink rule. As field 0 it has no branch, so the marker
    ''' never matches.
    ''' </summary>
    Friend Const T_amk_Topic As String = "topic" '  or tp
    Friend Const T_amk_Topic2 As String = "tp" '  or "topic"
    ''' <summary>
    ''' Read only as field 1 of the text rule, where it returns o.FontUnderline.
    ''' </summary>
    Friend Const T_amk_Underline As String = "underline" '  or ul
    Friend Const T_amk_Underline2 As String = "ul" '  or "underline"
    ''' <summary>
    ''' Read only in field 1 after "task", where it calls o.IsUnstartedTask.
    ''' </summary>
    Friend Const T_amk_Unstarted As String = "unstarted" '  or us
    Friend Const T_amk_Unstarted2 As String = "us" '  or "unstarted"
    ''' <summary>
    ''' A link kind in field 1 of the hyperlink rule. The address is checked against each entry of
    ''' Utilities.s_WebLinkPrefixes, ignoring case.
    ''' </summary>
    Friend Const T_amk_Web As String = "web" '  or ww
    Friend Const T_amk_Web2 As String = "ww" '  or "web"
    ''' <summary>
    ''' A unit word. After a count it multiplies by 7 and calls IsInXDays, so "2:week" passes 14.
    ''' </summary>
    Friend Const T_amk_Week As String = "week" '  or wk
    Friend Const T_amk_Week2 As String = "wk" '  or "week"
    ''' <summary>
    ''' Field-0 keyword only, answered by o.HasXMacro. Arguments are ignored.
    ''' </summary>
    Friend Const T_amk_XMacro As String = "xmacro" '  or xm
    Friend Const T_amk_XMacro2 As String = "xm" '  or "xmacro"
    ''' <summary>
    ''' A unit word. After a count it calls IsInXYears with the count unchanged, and after past,
    ''' future, last, this or next it selects the Year variant.
    ''' </summary>
    Friend Const T_amk_Year As String = "year" '  or yr
    Friend Const T_amk_Year2 As String = "yr" '  or "year"
    ''' <summary>
    ''' A single-day qualifier that takes no unit. In the both-dates rules, the due date and the
    ''' start date must both fall yesterday.
    ''' </summary>
    Friend Const T_amk_Yesterday As String = "yesterday" '  or yd
    Friend Const T_amk_Yesterday2 As String = "yd" '  or "yesterday"

#End Region

#End Region

#Region " Variables "

    ''' <summary>
    ''' Shared calendar used by every date test in f_GetAutoMarkerStatus. It is dereferenced
    ''' there without a Nothing check. p_RefreshCalendar must therefore run before date rules
    ''' are evaluated, and again after any call to p_DestroyCalendar.
    ''' </summary>
    Friend o_Calendar As clsCalendar = Nothing

#End Region

    ''' <summary>
    ''' Keyword codes returned by f_TextToEnum. Groups start at round numbers, and each member
    ''' without an explicit value is one more than the member before it.
    ''' </summary>
    Public Enum enumAutoMarkerKeyword As Integer

#Region " Error and Undefined "

        ''' <summary>
        ''' Must stay the zero member. A newly dimensioned structConditionField has e_Keyword =
        ''' 0, and blank fields also map here, so unset and blank fields look the same to every
        ''' check against amk_Undefined.
        ''' </summary>
        amk_Undefined
        ''' <summary>
        ''' Any non-empty field that is not a keyword, including numbers such as "3" and quoted
        ''' free text.
        ''' </summary>
        amk_StringValue

#End Region

        ''' <summary>
        ''' "none" or "no". The date, duration, resources and priority rules use it to test for
        ''' absence.
        ''' </summary>
        amk_None

#Region " Topic Types "

        ''' <summary>
        ''' The following members are CalloutTopic 11, SummaryTopic 12, CentralTopic 13,
        ''' MainTopic 14 and Level 15.
        ''' </summary>
        amk_FloatingTopic = 10
        ''' <summary>
        ''' Topic-type keywords are read only in field 0, each answered by one wrapper property. Any
        ''' arguments written after them are ignored.
        ''' </summary>
        amk_CalloutTopic
        amk_SummaryTopic
        amk_CentralTopic
        amk_MainTopic
        ''' <summary>
        ''' The level rule takes its number from field 1.
        ''' </summary>
        amk_Level

#End Region

#Region " General "

        ''' <summary>
        ''' Link kinds and operands of the hyperlink rule: Hyperlink 20 through Relationship 26.
        ''' Relationship is also a first-field rule of its own.
        ''' </summary>
        amk_Hyperlink = 20
        ''' <summary>
        ''' Web, Email, File, Folder and Topic are link kinds that only the hyperlink rule reads, in
        ''' its field 1. None of them has a branch when used as a first field.
        ''' </summary>
        amk_Web
        amk_Email
        amk_File
        amk_Folder
        amk_Topic
        ''' <summary>
        ''' Doubles as a first-field rule answered by o.HasRelationships.
        ''' </summary>
        amk_Relationship

        ''' <summary>
        ''' Attachment and XMacro are field-0 presence tests, answered by o.HasAttachments and
        ''' o.HasXMacro.
        ''' </summary>
        amk_Attachment = 30
        amk_XMacro

        ''' <summary>
        ''' BusinessTopic and ControlStrip are field-0 presence tests, answered by o.IsBusinessTopic
        ''' and o.HasControlStrip.
        ''' </summary>
        amk_BusinessTopic = 40
        amk_ControlStrip

        ''' <summary>
        ''' Field-0 keyword whose answer comes from the shared legend list in Utilities rather than
        ''' from the wrapper.
        ''' </summary>
        amk_ActiveLegend = 50

        ''' <summary>
        ''' Notes and Comments are field-0 presence tests, answered by o.HasNotesText and
        ''' o.HasReviewComments.
        ''' </summary>
        amk_Notes = 60
        amk_Comments = 70

        ''' <summary>
        ''' A rule keyword only. A label rule reads its operator from field 1 and its value from
        ''' field 2.
        ''' </summary>
        amk_Label = 80

        ''' <summary>
        ''' Field-0 presence test, answered by o.HasTopicBookmark.
        ''' </summary>
        amk_Bookmark = 90

        ''' <summary>
        ''' Frame, Boundary and Image are field-0 presence tests answered by wrapper properties.
        ''' None of them reads an argument.
        ''' </summary>
        amk_Frame = 100
        amk_Boundary = 110
        amk_Image = 120

        ''' <summary>
        ''' FillColor and FontColor rules are suppressed when e_GroupType is the matching colour
        ''' group type.
        ''' </summary>
        amk_FillColor = 130
        amk_FontColor = 140

        ''' <summary>
        ''' The text rule and its font flags, 200 to 204.
        ''' </summary>
        amk_Text = 200
        ''' <summary>
        ''' The four font flags are read only as field 1 of the text rule. Nothing else in
        ''' f_GetAutoMarkerStatus refers to them.
        ''' </summary>
        amk_Bold = 201
        amk_Italic = 202
        amk_Underline = 203
        amk_Strikethrough = 204

        ''' <summary>
        ''' The only keyword for which f_ConfigureAutoMarker returns amt_CreateOnly.
        ''' </summary>
        amk_Key = 206

        ''' <summary>
        ''' Comparison operators. The Key rule passes their enum values directly to o.Text as
        ''' its second argument.
        ''' </summary>
        amk_Is = 250
        ''' <summary>
        ''' Contains, StartsWith and EndsWith are read as operators by the hyperlink, resources,
        ''' task resources, text, key and label rules.
        ''' </summary>
        amk_Contains = 251
        amk_StartsWith = 252
        amk_EndsWith = 253

#End Region

#Region " Task Keywords "

        ''' <summary>
        ''' Part task stands alone at 300; the other task states run from 310 to 318.
        ''' </summary>
        amk_PartTask = 300

        ''' <summary>
        ''' Following members: Overdue 311 up to Priority 318.
        ''' </summary>
        amk_Task = 310
        ''' <summary>
        ''' Unstarted through Complete are task states read as field 1 after "task". Duration,
        ''' Resources and Priority serve both as first-field rules and as task properties in field
        ''' 1.
        ''' </summary>
        amk_Overdue
        amk_Unstarted
        amk_Started
        amk_Incomplete
        amk_Complete
        amk_Duration
        amk_Resources
        amk_Priority
#End Region

#Region " Date Keywords "

        ''' <summary>
        ''' StartDate 400, DueDate 410, Date 420 and Dates 421 serve both as top-level rule
        ''' keywords and as qualifiers after "task".
        ''' </summary>
        amk_StartDate = 400
        ''' <summary>
        ''' DueDate mirrors StartDate in every rule that accepts them, with the same field layout
        ''' and the same qualifiers.
        ''' </summary>
        amk_DueDate = 410
        amk_Date = 420
        amk_Dates = 421

        ''' <summary>
        ''' Past 433, Last 434, This 435, Next 436, Future 437.
        ''' </summary>
        amk_Past = 433
        ''' <summary>
        ''' Last, This and Next need a unit in the following field, while Past and Future fall back
        ''' to IsPast or IsFuture without one.
        ''' </summary>
        amk_Last
        amk_This
        amk_Next
        amk_Future

        ''' <summary>
        ''' Yesterday 444, Today 445, Tomorrow 446.
        ''' </summary>
        amk_Yesterday = 444
        ''' <summary>
        ''' Today and Tomorrow, like Yesterday, take no unit.
        ''' </summary>
        amk_Today
        amk_Tomorrow

        ''' <summary>
        ''' Values run Day 452, Week 453, Month 454, Quarter 455 and Year 456. amk_FYear is
        ''' fixed at 457 directly after them. One more member in this run would push amk_Year
        ''' onto 457, and VB accepts the duplicate value without a warning.
        ''' </summary>
        amk_Day = 452
        ''' <summary>
        ''' Week, Month and Year are the units the count forms accept, besides Day. Week is
        ''' converted to days by multiplying by 7.
        ''' </summary>
        amk_Week
        amk_Month
        amk_Quarter
        amk_Year

        ''' <summary>
        ''' FQuarter takes 458.
        ''' </summary>
        amk_FYear = 457
        ''' <summary>
        ''' FQuarter and FYear are accepted only as units after past, future, last, this and next.
        ''' </summary>
        amk_FQuarter

#End Region

    End Enum

    ''' <summary>
    ''' One parsed field of a rule, filled by f_ConfigureAutoMarker and read by
    ''' f_GetAutoMarkerStatus.
    ''' </summary>
    Friend Structure structConditionField
        ''' <summary>
        ''' amk_Undefined for a blank field and amk_StringValue for unrecognised text. Quoted
        ''' words are still looked up, so "'bold'" becomes amk_Bold.
        ''' </summary>
        Dim e_Keyword As enumAutoMarkerKeyword
        ''' <summary>
        ''' True when matching single or double quotes wrapped the field.
        ''' </summary>
        Dim b_IsQuoted As Boolean
        ''' <summary>
        ''' Measured after the quotes are removed, so spaces inside quotes count, while spaces
        ''' around an unquoted value have already been trimmed. f_GetAutoMarkerStatus does not
        ''' read it.
        ''' </summary>
        Dim b_ContainsSpaces As Boolean
        ''' <summary>
        ''' Field text with the quotes removed, lowercased unless quoted. After
        ''' f_ConfigureAutoMarker it is never Nothing; blank fields hold "".
        ''' </summary>
        Dim s_StringValue As String
        ''' <summary>
        ''' Set only for fields 1 to 4; field 0 always keeps False. Also False when a number
        ''' overflows.
        ''' </summary>
        Dim b_IsInteger As Boolean
        ''' <summary>
        ''' The parsed count with its sign kept: "-3" gives -3.
        ''' </summary>
        Dim i_Value As Integer
        ''' <summary>
        ''' Minus the absolute value, so 3 and -3 both give -3, and the overdue forms always
        ''' receive a count of zero or less.
        ''' </summary>
        Dim i_NegativeValue As Integer
    End Structure

#End Region

#Region " Methods "

    ''' <summary>
    ''' Keeps o_Calendar aligned with the current date. A calendar whose IsToday rejects today's
    ''' date is replaced, so after the date changes the next call moves today, yesterday and the
    ''' week, month and year tests forward.
    ''' </summary>
    Friend Sub p_RefreshCalendar()

        ' The first call creates the calendar.
        If o_Calendar Is Nothing Then
            ' The calendar is created on first use. Nothing date-dependent exists until a caller
            ' asks for it, because the field starts as Nothing.
            o_Calendar = New clsCalendar
        Else
            ' Now.Date is local time with the time of day removed, so this check fails only
            ' after the local date has changed.
            If Not o_Calendar.IsToday(Now.Date) Then
                ' Replacing the instance instead of updating it means that any state the old
                ' calendar held for its own day goes with it.
                o_Calendar = Nothing
                ' The replacement uses the same parameterless constructor as the first calendar.
                o_Calendar = New clsCalendar
            End If
        End If

    End Sub

    ''' <summary>
    ''' Afterwards o_Calendar is Nothing, and every date rule fails on first use until
    ''' p_RefreshCalendar runs again.
    ''' </summary>
    Friend Sub p_DestroyCalendar()

        ' The test means that a second call, or a call before any refresh, leaves o_Calendar as
        ' Nothing without error.
        If Not o_Calendar Is Nothing Then
            o_Calendar = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Splits a marker name such as "Urgent $ task : started" into its display name ("Urgent")
    ''' and five parsed fields ("task", "started", "", "", ""), and returns how the marker is
    ''' handled. s_Name and v_ConditionFields are outputs; s_FullName is only read.
    ''' </summary>
    Friend Function f_ConfigureAutoMarker(ByRef s_FullName As String, _
                                            ByRef s_Name As String, _
                                            ByRef v_ConditionFields() As structConditionField) _
                                                    As clsMarker.enumAutoMarkerType

        ' Loop index for both the padding loop and the per-field loop. In the second loop it is
        ' also the position written into v_ConditionFields.
        Dim i_FieldCount As Integer
        ' Holds the pieces of the padded rule text. Only indexes 0 to N_MaxAutoFields - 1 are ever
        ' read.
        Dim a_Fields() As String
        ' Must start as "" rather than Nothing. When the name has no prefix, this value is padded
        ' directly, giving "::::" and five blank fields.
        Dim s_FieldInput As String = ""
        ' The Catch clause below names this variable without an As clause, which VB accepts for a
        ' local already declared in scope.
        Dim x_Exception As Exception

        ' Default when the name has no prefix: the whole name is displayed, every field stays
        ' blank, and the result below is amt_None.
        s_Name = s_FullName
        ' ReDim replaces whatever array the caller passed, so nothing from an earlier rule
        ' survives. Each field starts as amk_Undefined with False flags, zero numbers and a
        ' Nothing string.
        ReDim v_ConditionFields(N_MaxAutoFields - 1)

        ' A name without the prefix skips straight to padding with s_FieldInput still empty. Every
        ' field then comes out blank, and field 0 is amk_Undefined, which returns amt_None. "Plan"
        ' gives s_Name "Plan" and amt_None.
        If s_FullName.Contains("$") Then

            ' Everything after the first prefix, trimmed. Later "$" characters stay in the
            ' rule text. "Due $date:today" gives "date:today".
            s_FieldInput = s_FullName.Substring(s_FullName.IndexOf(T_AutoMarkerPrefix) + T_AutoMarkerPrefix.Length).Trim

            ' Text before the prefix becomes the display name.
            s_Name = s_FullName.Substring(0, s_FullName.IndexOf(T_AutoMarkerPrefix)).Trim
            ' A name that starts with the prefix, such as "$task", would get an empty display
            ' name, so the full text is used instead.
            If s_Name.Length = 0 Then s_Name = s_FullName

        End If

        ' Padding the input with four extra separators means the split below always yields at
        ' least N_MaxAutoFields pieces, so reading indexes 0 to 4 never runs past the array.
        ' For example, "task:overdue" becomes "task:overdue::::" and splits into six pieces.
        ' Pieces 2 to 4 are empty strings and the sixth is never read.
        For i_FieldCount = 1 To N_MaxAutoFields - 1
            ' With N_MaxAutoFields at 5, this runs four times. A rule that already has four colons
            ' still gets four more, and the extra empty pieces are never read.
            s_FieldInput &= T_AutoMarkerSeparator
        Next

        ' The split runs before quotes are examined, so a colon inside quotes still ends the
        ' field. "text:is:'a:b'" gives field 2 "'a" and field 3 "b'"; neither counts as
        ' quoted, because each has a quote at one end only. Anything past the fifth piece is
        ' dropped, including text after a fifth colon.
        a_Fields = s_FieldInput.Split(New Char() {CChar(T_AutoMarkerSeparator)})

        ' Each field is parsed on its own: field 0 is the rule keyword and fields 1 to 4 are
        ' its arguments.
        For i_FieldCount = 0 To N_MaxAutoFields - 1

            ' Trimming before the quote test means spaces outside the quotes do not stop a
            ' field from counting as quoted.
            s_FieldInput = a_Fields(i_FieldCount).Trim

            ' Numbers are read only from the argument fields. A numeric first field is just
            ' amk_StringValue, and f_GetAutoMarkerStatus has no branch for that, so such a
            ' rule never matches.
            If i_FieldCount > 0 Then
                ' Only the numeric conversion is guarded. The quote handling and keyword lookup
                ' that follow run outside the Try, on every field.
                Try
                    ' The test runs on the raw field with its quotes still on, so "'3'" is not
                    ' numeric. IsNumeric also accepts decimals, and CInt rounds them to the
                    ' nearest integer with halves going to the even side: "2.5" gives 2 and
                    ' "3.5" gives 4.
                    v_ConditionFields(i_FieldCount).b_IsInteger = IsNumeric(s_FieldInput)
                    ' IsNumeric sees the trimmed field, so "  3 " counts as a number. A blank
                    ' field is not numeric, so b_IsInteger stays False for every empty argument.
                    If v_ConditionFields(i_FieldCount).b_IsInteger Then
                        ' Worked case: "-3" stores -3 here and -3 in i_NegativeValue, while "3"
                        ' stores 3 here and -3 there. A non-numeric field leaves both at the 0
                        ' that ReDim gave them.
                        v_ConditionFields(i_FieldCount).i_Value = CInt(s_FieldInput)
                        ' "5" and "-5" both store -5 here.
                        v_ConditionFields(i_FieldCount).i_NegativeValue = -1 * Math.Abs(v_ConditionFields(i_FieldCount).i_Value)
                    End If

                Catch x_Exception
                    ' CInt throws OverflowException for numbers outside the Integer range, and
                    ' Math.Abs throws for -2147483648. Either way the field ends up
                    ' non-numeric, although i_Value may already hold the parsed number.
                    v_ConditionFields(i_FieldCount).b_IsInteger = False
                End Try
            End If

            ' A field counts as quoted only when the same mark opens and closes it. "'abc",
            ' "'abc"" and a lone "'" stay unquoted and are lowercased with their quote characters
            ' kept.
            If s_FieldInput.Length >= 2 * T_AutoDelimiter1.Length And s_FieldInput.StartsWith(T_AutoDelimiter1) And s_FieldInput.EndsWith(T_AutoDelimiter1) Then
                ' Removes one delimiter from each end: "'Red Team'" becomes "Red Team".
                s_FieldInput = s_FieldInput.Substring(T_AutoDelimiter1.Length, _
                                        s_FieldInput.Length - 2 * T_AutoDelimiter1.Length)
                ' A field of exactly two quotes, "''", becomes "" here but is marked quoted.
                ' f_TextToEnum still returns amk_Undefined for it, so every blank check treats it
                ' as missing.
                v_ConditionFields(i_FieldCount).b_IsQuoted = True

            ElseIf s_FieldInput.Length >= 2 * T_AutoDelimiter2.Length And s_FieldInput.StartsWith(T_AutoDelimiter2) And s_FieldInput.EndsWith(T_AutoDelimiter2) Then
                ' Tried only when the single-quote test fails. A field such as '"x"', wrapped in
                ' single quotes and holding double quotes, is handled by the branch above and
                ' keeps its inner double quotes.
                s_FieldInput = s_FieldInput.Substring(T_AutoDelimiter2.Length, _
                                        s_FieldInput.Length - 2 * T_AutoDelimiter2.Length)
                ' From here on, double-quoted text behaves exactly like single-quoted text: its
                ' case is kept and the quoted flag is set.
                v_ConditionFields(i_FieldCount).b_IsQuoted = True

            Else
                ' Unquoted values are lowercased so keyword lookup and the case-ignoring
                ' comparisons see a single case. Quoted values keep the case that was typed,
                ' for the case-sensitive comparisons in the hyperlink, text and label rules.
                s_FieldInput = s_FieldInput.ToLower()
                ' Sets the flag explicitly, although ReDim already left it False, so the flags of
                ' each field depend only on that field's own text.
                v_ConditionFields(i_FieldCount).b_IsQuoted = False

            End If

            ' Stored for f_GetAutoMarkerStatus, which reads it after an operator or as the whole
            ' value. For a keyword it is simply the lowercased word.
            v_ConditionFields(i_FieldCount).s_StringValue = s_FieldInput
            ' Keyword lookup runs on the stripped value whether or not it was quoted, so
            ' quoting a keyword word does not make it plain text. "$text:'bold'" takes the
            ' bold-font branch rather than comparing the topic text with "bold".
            v_ConditionFields(i_FieldCount).e_Keyword = AutoMarkers.f_TextToEnum(s_FieldInput)
            ' Measured on the final stored text. "'a b'" gives True, and unquoted "a b" also gives
            ' True, because the trim removes only the outer spaces.
            v_ConditionFields(i_FieldCount).b_ContainsSpaces = s_FieldInput.IndexOf(" ") >= 0


        Next

        ' The marker type depends only on field 0.
        Select Case v_ConditionFields(0).e_Keyword

            ' There is no "$" part, or nothing follows it, so the marker is not automatic.
            Case enumAutoMarkerKeyword.amk_Undefined
                ' Worked case: "Plan $" has an empty rule after the prefix, so field 0 is blank.
                ' The marker is an ordinary one, although its display name becomes "Plan".
                f_ConfigureAutoMarker = clsMarker.enumAutoMarkerType.amt_None

            ' Key rules are the only ones that return amt_CreateOnly.
            Case enumAutoMarkerKeyword.amk_Key
                ' Only field 0 decides this, so "$key:is:x" and a bare "$key" both return
                ' amt_CreateOnly.
                f_ConfigureAutoMarker = clsMarker.enumAutoMarkerType.amt_CreateOnly

            ' This also covers an unrecognised first word (amk_StringValue).
            ' f_GetAutoMarkerStatus has no branch for it and always returns False.
            Case Else
                ' Covers every other recognised keyword, including words such as bold or day that
                ' f_GetAutoMarkerStatus reads only as arguments.
                f_ConfigureAutoMarker = clsMarker.enumAutoMarkerType.amt_CreateRemove

        End Select

    End Function

    ''' <summary>
    ''' Maps one field to its keyword. A blank field gives amk_Undefined and any other unknown
    ''' text gives amk_StringValue, so the result is always one of those two or a listed
    ''' keyword.
    ''' </summary>
    Private Function f_TextToEnum(ByVal s_Keyword As String) As enumAutoMarkerKeyword

        ' Quoted values arrive with their case kept; lowercasing here makes keyword matching
        ' case-insensitive for them as well.
        s_Keyword = s_Keyword.Trim.ToLower

        ' Checked after trimming, so a field of spaces only is blank too. amk_Undefined thus stays
        ' the single code for a missing argument.
        If s_Keyword.Length = 0 Then
            f_TextToEnum = enumAutoMarkerKeyword.amk_Undefined

        Else
            ' Select Case compares strings exactly and takes the first Case that matches.
            Select Case s_Keyword.Trim.ToLower
                ' Both spellings share one Case. A new keyword needs a constant pair, a Case here
                ' and an enum member; otherwise the word falls through to amk_StringValue.
                Case T_amk_ActiveLegend, T_amk_ActiveLegend2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_ActiveLegend

                Case T_amk_Attachment, T_amk_Attachment2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Attachment

                Case T_amk_BusinessTopic, T_amk_BusinessTopic2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_BusinessTopic

                Case T_amk_Bold, T_amk_Bold2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Bold

                Case T_amk_Bookmark, T_amk_Bookmark2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Bookmark

                Case T_amk_Boundary, T_amk_Boundary2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Boundary

                Case T_amk_CalloutTopic, T_amk_CalloutTopic2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_CalloutTopic

                Case T_amk_CentralTopic, T_amk_CentralTopic2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_CentralTopic

                Case T_amk_Comments, T_amk_Comments2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Comments

                Case T_amk_Complete, T_amk_Complete2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Complete

                Case T_amk_Contains, T_amk_Contains2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Contains

                Case T_amk_ControlStrip, T_amk_ControlStrip2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_ControlStrip

                Case T_amk_Duration, T_amk_Duration2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Duration

                Case T_amk_Date, T_amk_Date2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Date

                ' "date" and "dates" are exact, different strings, so both cases are reachable
                ' whatever their order.
                Case T_amk_Dates, T_amk_Dates2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Dates

                Case T_amk_Day, T_amk_Day2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Day

                Case T_amk_DueDate, T_amk_DueDate2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_DueDate

                Case T_amk_Email, T_amk_Email2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Email

                Case T_amk_EndsWith, T_amk_EndsWith2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_EndsWith

                Case T_amk_File, T_amk_File2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_File

                Case T_amk_FillColor, T_amk_FillColor2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_FillColor

                Case T_amk_FloatingTopic, T_amk_FloatingTopic2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_FloatingTopic

                Case T_amk_Folder, T_amk_Folder2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Folder

                Case T_amk_FontColor, T_amk_FontColor2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_FontColor

                ' "ft" is taken by the floating-topic case above; the date rules read that as future.
                Case T_amk_Future, T_amk_Future2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Future

                Case T_amk_Frame, T_amk_Frame2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Frame

                Case T_amk_FYear, T_amk_FYear2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_FYear

                Case T_amk_FQuarter, T_amk_FQuarter2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_FQuarter

                Case T_amk_Hyperlink, T_amk_Hyperlink2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Hyperlink

                Case T_amk_Image, T_amk_Image2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Image

                Case T_amk_Incomplete, T_amk_Incomplete2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Incomplete

                ' Matches only the exact word "is". A typo such as "iz" becomes amk_StringValue
                ' and is then used as a plain value.
                Case T_amk_Is           '(no alternative abbreviation)
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Is

                Case T_amk_Italic, T_amk_Italic2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Italic

                Case T_amk_Key, T_amk_Key2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Key

                Case T_amk_Label, T_amk_Label2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Label

                Case T_amk_Last, T_amk_Last2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Last

                Case T_amk_Level, T_amk_Level2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Level

                Case T_amk_MainTopic, T_amk_MainTopic2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_MainTopic

                Case T_amk_Month, T_amk_Month2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Month

                Case T_amk_Next, T_amk_Next2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Next

                ' Because "no" maps here, "$text:no" takes the whole-text branch with the value
                ' "no". The typed word is kept in s_StringValue either way.
                Case T_amk_None, T_amk_None2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_None

                Case T_amk_Notes, T_amk_Notes2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Notes

                Case T_amk_Overdue, T_amk_Overdue2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Overdue

                ' The full word "parttask" does not match. Only "part" and "pt" reach
                ' amk_PartTask.
                Case T_amk_PartTask, T_amk_PartTask2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_PartTask

                Case T_amk_Past, T_amk_Past2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Past

                Case T_amk_Priority, T_amk_Priority2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Priority

                Case T_amk_Quarter, T_amk_Quarter2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Quarter

                Case T_amk_Relationship, T_amk_Relationship2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Relationship

                Case T_amk_Resources, T_amk_Resources2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Resources

                Case T_amk_StartDate, T_amk_StartDate2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_StartDate

                Case T_amk_Started, T_amk_Started2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Started

                Case T_amk_StartsWith, T_amk_StartsWith2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_StartsWith

                Case T_amk_Strikethrough, T_amk_Strikethrough2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Strikethrough

                Case T_amk_SummaryTopic, T_amk_SummaryTopic2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_SummaryTopic

                Case T_amk_Task, T_amk_Task2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Task

                Case T_amk_Text, T_amk_Text2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Text

                Case T_amk_This, T_amk_This2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_This

                Case T_amk_Today, T_amk_Today2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Today

                Case T_amk_Tomorrow, T_amk_Tomorrow2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Tomorrow

                Case T_amk_Topic, T_amk_Topic2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Topic

                Case T_amk_Underline, T_amk_Underline2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Underline

                Case T_amk_Unstarted, T_amk_Unstarted2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Unstarted

                Case T_amk_Web, T_amk_Web2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Web

                Case T_amk_Week, T_amk_Week2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Week

                Case T_amk_XMacro, T_amk_XMacro2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_XMacro

                Case T_amk_Year, T_amk_Year2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Year

                Case T_amk_Yesterday, T_amk_Yesterday2
                    f_TextToEnum = enumAutoMarkerKeyword.amk_Yesterday

                ' Numbers, free text and misspelt keywords all end up here; callers then read
                ' s_StringValue.
                Case Else
                    ' The numeric value itself is not decided here. f_ConfigureAutoMarker sets
                    ' b_IsInteger and i_Value separately, so e_Keyword alone cannot tell a number
                    ' from free text.
                    f_TextToEnum = enumAutoMarkerKeyword.amk_StringValue

            End Select
        End If
    End Function

    ''' <summary>
    ''' Decides whether one topic satisfies a parsed rule. v_ConditionFields must hold at least
    ''' five entries, as built by f_ConfigureAutoMarker, and o_Calendar must be set before any
    ''' date rule runs. Any combination of rule and arguments with no branch below returns
    ''' False.
    ''' </summary>
    Friend Function f_GetAutoMarkerStatus(ByRef v_ConditionFields() As structConditionField, _
                                          ByVal o_Topic As clsTopicWrapper, _
                                          ByVal e_GroupType As Mindjet.MindManager.Interop.MmMapMarkerGroupType) As Boolean

        ' Starts as False, so any branch that makes no assignment for the given arguments
        ' leaves the marker off.
        Dim b_Result As Boolean = False
        ' Receives each entry of Utilities.s_WebLinkPrefixes in turn. Because it is declared As
        ' String, the list must yield strings under Option Strict.
        Dim s_Next As String
        ' Receives each entry of Utilities.s_EmailLinkPrefixes, in the same way as the web scan.
        Dim s_Email As String
        ' Short alias for the wrapper; the caller's reference is not affected.
        Dim o As clsTopicWrapper = o_Topic

        ' Field 0 selects the rule, and the remaining fields are read by position, so what an
        ' index means depends on the branch. Top-level date rules read their qualifier from
        ' field 1; the task date rules read it from field 2.
        Select Case v_ConditionFields(0).e_Keyword

            ' Nothing below matches a topic without a hyperlink, whatever the arguments.
            Case enumAutoMarkerKeyword.amk_Hyperlink
                ' o.HasHyperlink gates every sub-case, so the address-reading calls below never
                ' run for a topic without a link.
                If o.HasHyperlink Then
                    ' Field 1 is a link kind or an operator; after an operator, field 2 holds
                    ' the value.
                    Select Case v_ConditionFields(1).e_Keyword

                        ' Web and email compare the address with prefix lists from Utilities,
                        ' ignoring case, and stop at the first prefix that matches.
                        Case enumAutoMarkerKeyword.amk_Web

                            ' Setting the result only on a match means that a list with no
                            ' matching prefix leaves b_Result at its initial False.
                            For Each s_Next In Utilities.s_WebLinkPrefixes
                                If o.HyperlinkAddress.StartsWith(s_Next, StringComparison.CurrentCultureIgnoreCase) Then
                                    b_Result = True
                                    ' Stops at the first match, since testing the remaining
                                    ' prefixes could not change a True result.
                                    Exit For
                                End If
                            Next

                        Case enumAutoMarkerKeyword.amk_Email
                            ' The same scan as web, over the e-mail prefix list.
                            ' "$hyperlink:email" and "$hyperlink:em" are identical.
                            For Each s_Email In Utilities.s_EmailLinkPrefixes
                                If o.HyperlinkAddress.StartsWith(s_Email, StringComparison.CurrentCultureIgnoreCase) Then
                                    b_Result = True
                                    Exit For
                                End If
                            Next

                        ' File and folder come from the wrapper's own flags, not from the
                        ' address text.
                        Case enumAutoMarkerKeyword.amk_File
                            ' Fields 2 to 4 are ignored for file and for folder.
                            b_Result = o.HyperlinkIsFile

                        Case enumAutoMarkerKeyword.amk_Folder
                            b_Result = o.HyperlinkIsFolder

                        ' A hyperlink with an empty address counts as a link to a topic.
                        Case enumAutoMarkerKeyword.amk_Topic
                            ' Worked case: a link whose address is "" matches "$hyperlink:topic".
                            ' Any non-empty address does not.
                            b_Result = o.HyperlinkAddress.Length = 0

                        ' A quoted value is compared case-sensitively and an unquoted one
                        ' ignoring case. A blank value leaves the result False.
                        Case enumAutoMarkerKeyword.amk_Contains
                            ' Blank includes a quoted empty value such as "''", because
                            ' f_TextToEnum maps its empty text to amk_Undefined.
                            If v_ConditionFields(2).e_Keyword <> AutoMarkers.enumAutoMarkerKeyword.amk_Undefined Then
                                If v_ConditionFields(2).b_IsQuoted Then
                                    ' CurrentCulture compares with case, so "'Docs'" does not
                                    ' match an address that contains only "docs".
                                    b_Result = o.HyperlinkAddress.IndexOf(v_ConditionFields(2).s_StringValue, StringComparison.CurrentCulture) >= 0
                                Else
                                    ' Unquoted values were lowercased during parsing, and the
                                    ' ignore-case comparison makes that irrelevant.
                                    ' "$hyperlink:contains:DOCS" finds "Docs".
                                    b_Result = o.HyperlinkAddress.IndexOf(v_ConditionFields(2).s_StringValue, StringComparison.CurrentCultureIgnoreCase) >= 0
                                End If
                            End If

                        Case enumAutoMarkerKeyword.amk_StartsWith
                            If v_ConditionFields(2).e_Keyword <> AutoMarkers.enumAutoMarkerKeyword.amk_Undefined Then
                                If v_ConditionFields(2).b_IsQuoted Then
                                    b_Result = o.HyperlinkAddress.StartsWith(v_ConditionFields(2).s_StringValue, StringComparison.CurrentCulture)
                                Else
                                    b_Result = o.HyperlinkAddress.StartsWith(v_ConditionFields(2).s_StringValue, StringComparison.CurrentCultureIgnoreCase)
                                End If
                            End If

                        ' Worked case: "$hyperlink:ew:.pdf" matches an address ending in ".PDF",
                        ' because the unquoted form ignores case.
                        Case enumAutoMarkerKeyword.amk_EndsWith
                            If v_ConditionFields(2).e_Keyword <> AutoMarkers.enumAutoMarkerKeyword.amk_Undefined Then
                                If v_ConditionFields(2).b_IsQuoted Then
                                    b_Result = o.HyperlinkAddress.EndsWith(v_ConditionFields(2).s_StringValue, StringComparison.CurrentCulture)
                                Else
                                    b_Result = o.HyperlinkAddress.EndsWith(v_ConditionFields(2).s_StringValue, StringComparison.CurrentCultureIgnoreCase)
                                End If
                            End If

                        ' There is no blank check here: "$hyperlink:is" without a value
                        ' compares the address with "", which is true only for an empty
                        ' address.
                        Case enumAutoMarkerKeyword.amk_Is
                            ' Quoted: exact, case-sensitive equality with the stored text.
                            If v_ConditionFields(2).b_IsQuoted Then
                                b_Result = (o.HyperlinkAddress = v_ConditionFields(2).s_StringValue)
                            Else
                                ' Both sides are uppercased with the current culture before
                                ' comparing, so differences of case are ignored.
                                b_Result = (o.HyperlinkAddress.ToUpper = v_ConditionFields(2).s_StringValue.ToUpper)
                            End If

                        ' Field 1 is neither a link kind nor an operator, so it is taken as
                        ' the whole address: "$hyperlink:abc" matches an address of "ABC" in
                        ' any case.
                        Case Else
                            ' Reached by any field 1 that is not a listed link kind or operator,
                            ' including other keywords. "$hyperlink:bold" compares the address
                            ' with "bold".
                            If v_ConditionFields(1).e_Keyword <> AutoMarkers.enumAutoMarkerKeyword.amk_Undefined Then
                                If v_ConditionFields(1).b_IsQuoted Then
                                    ' A quoted field 1 keeps its case, so "$hyperlink:'ABC'"
                                    ' matches only the exact address "ABC".
                                    b_Result = (o.HyperlinkAddress = v_ConditionFields(1).s_StringValue)
                                Else
                                    b_Result = (o.HyperlinkAddress.ToUpper = v_ConditionFields(1).s_StringValue.ToUpper)
                                End If
                            Else
                                ' A bare "$hyperlink" matches any topic that has a hyperlink.
                                b_Result = True
                            End If

                    End Select
                End If

            ' These presence rules ignore fields 1 to 4.
            Case enumAutoMarkerKeyword.amk_Relationship
                ' Any arguments after relationship are ignored, so "$relationship:x" equals
                ' "$relationship".
                b_Result = o.HasRelationships

            Case enumAutoMarkerKeyword.amk_Attachment
                b_Result = o.HasAttachments

            Case enumAutoMarkerKeyword.amk_XMacro
                ' o.HasXMacro alone decides, and fields 1 to 4 are not read.
                b_Result = o.HasXMacro

            Case enumAutoMarkerKeyword.amk_ControlStrip
                ' o.HasControlStrip alone decides, whatever follows the keyword.
                b_Result = o.HasControlStrip

            ' The top-level duration rule tests presence only. The "none" form exists only under
            ' "$task:duration".
            Case enumAutoMarkerKeyword.amk_Duration
                b_Result = o.HasDuration

            ' Also presence only. "$task:priority:none" is the form that tests for absence.
            Case enumAutoMarkerKeyword.amk_Priority
                b_Result = o.HasPriority

            ' Resource comparisons always ignore case, whether quoted or not, and do not
            ' require HasResources first.
            Case enumAutoMarkerKeyword.amk_Resources
                ' The operator comes from field 1 and the value from field 2, the same layout as
                ' the hyperlink and label rules.
                Select Case v_ConditionFields(1).e_Keyword

                    Case enumAutoMarkerKeyword.amk_Contains
                        If v_ConditionFields(2).e_Keyword <> AutoMarkers.enumAutoMarkerKeyword.amk_Undefined Then
                            ' Quoting has no effect here: even "'Team'" is searched for while
                            ' ignoring case.
                            b_Result = (o.Resources.IndexOf(v_ConditionFields(2).s_StringValue, StringComparison.CurrentCultureIgnoreCase) >= 0)
                        End If

                    Case enumAutoMarkerKeyword.amk_StartsWith
                        If v_ConditionFields(2).e_Keyword <> AutoMarkers.enumAutoMarkerKeyword.amk_Undefined Then
                            ' Worked case: "$resources:sw:dev" matches resource text that begins
                            ' with "Dev" or "dev".
                            b_Result = o.Resources.StartsWith(v_ConditionFields(2).s_StringValue, StringComparison.CurrentCultureIgnoreCase)
                        End If

                    Case enumAutoMarkerKeyword.amk_EndsWith
                        If v_ConditionFields(2).e_Keyword <> AutoMarkers.enumAutoMarkerKeyword.amk_Undefined Then
                            b_Result = o.Resources.EndsWith(v_ConditionFields(2).s_StringValue, StringComparison.CurrentCultureIgnoreCase)
                        End If

                    ' Exact comparison of the whole resource string, ignoring case.
                    Case enumAutoMarkerKeyword.amk_Is
                        If v_ConditionFields(2).e_Keyword <> AutoMarkers.enumAutoMarkerKeyword.amk_Undefined Then
                            ' Uppercases both sides, so whole-string equality ignores case, as the
                            ' other resource operators do.
                            b_Result = (o.Resources.ToUpper = v_ConditionFields(2).s_StringValue.ToUpper)
                        End If

                    ' Any other or missing argument, including an unrecognised word, tests
                    ' only whether resources exist.
                    Case Else
                        b_Result = o.HasResources

                End Select

            Case enumAutoMarkerKeyword.amk_BusinessTopic
                ' The answer comes entirely from the wrapper. Fields 1 to 4 are not consulted.
                b_Result = o.IsBusinessTopic

            ' Asks the shared legend list about the underlying topic rather than the wrapper.
            Case enumAutoMarkerKeyword.amk_ActiveLegend
                ' Utilities.o_ActiveLegends is state kept outside this module. Its IsGroupLegend
                ' answers for the wrapped topic, and no field after activelegend is read.
                b_Result = Utilities.o_ActiveLegends.IsGroupLegend(o.Topic)

            Case enumAutoMarkerKeyword.amk_Notes
                ' Field 0 alone decides. Any text written after "notes" is ignored.
                b_Result = o.HasNotesText

            Case enumAutoMarkerKeyword.amk_Comments
                ' Review comments are tested for presence only.
                b_Result = o.HasReviewComments

            Case enumAutoMarkerKeyword.amk_Bookmark
                ' Presence test. Arguments after the keyword are ignored.
                b_Result = o.HasTopicBookmark

            Case enumAutoMarkerKeyword.amk_Boundary
                ' Presence test, answered by the wrapper.
                b_Result = o.HasBoundary

            Case enumAutoMarkerKeyword.amk_Image
                ' Presence test, answered by the wrapper.
                b_Result = o.HasImage

            Case enumAutoMarkerKeyword.amk_Frame
                ' Presence test, answered by the wrapper.
                b_Result = o.HasFrame

            ' Task rules: field 1 selects the task property and field 2 onwards holds its
            ' argument.
            Case enumAutoMarkerKeyword.amk_Task

                ' Task rules never match for marker group type 4.
                If e_GroupType <> Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPercentage Then
                    ' An unrecognised word in field 1 leaves the result False.
                    Select Case v_ConditionFields(1).e_Keyword

                        ' A bare "$task" matches any task.
                        Case AutoMarkers.enumAutoMarkerKeyword.amk_Undefined
                            ' Worked case: "$task" leaves field 1 blank, so any topic for which
                            ' o.IsATask is True matches.
                            b_Result = o.IsATask

                        Case enumAutoMarkerKeyword.amk_PartTask
                            ' Each task-state word in field 1 maps to one wrapper property, and
                            ' fields 2 to 4 are ignored for it.
                            b_Result = o.IsPartTask

                        Case enumAutoMarkerKeyword.amk_Unstarted
                            b_Result = o.IsUnstartedTask

                        Case enumAutoMarkerKeyword.amk_Started
                            b_Result = o.IsStartedTask

                        Case enumAutoMarkerKeyword.amk_Incomplete
                            b_Result = o.IsIncompleteTask

                        Case enumAutoMarkerKeyword.amk_Complete
                            ' "$task:complete:x" gives the same result as "$task:complete", since
                            ' no further field is read.
                            b_Result = o.IsCompleteTask

                        ' Any field 2 other than "none", a blank one included, tests that a
                        ' duration exists.
                        Case enumAutoMarkerKeyword.amk_Duration
                            ' Only "none" in field 2 is checked. "$task:duration:3" still just
                            ' tests that a duration exists.
                            Select Case v_ConditionFields(2).e_Keyword

                                Case enumAutoMarkerKeyword.amk_None
                                    b_Result = o.NoTaskDuration

                                Case Else
                                    b_Result = o.HasTaskDuration

                            End Select

                        ' Task resources move the operator to field 2 and the value to field 3,
                        ' one place later than the top-level resources rule.
                        Case enumAutoMarkerKeyword.amk_Resources
                            Select Case v_ConditionFields(2).e_Keyword

                                Case enumAutoMarkerKeyword.amk_None
                                    ' "$task:resources:none" or "$task:resources:no" matches a
                                    ' task without resources.
                                    b_Result = o.NoTaskResources

                                Case enumAutoMarkerKeyword.amk_Contains
                                    If v_ConditionFields(3).e_Keyword <> AutoMarkers.enumAutoMarkerKeyword.amk_Undefined Then
                                        ' The comparison ignores case whether or not the value was
                                        ' quoted.
                                        b_Result = (o.TaskResources.IndexOf(v_ConditionFields(3).s_StringValue, StringComparison.CurrentCultureIgnoreCase) >= 0)
                                    End If

                                Case enumAutoMarkerKeyword.amk_StartsWith
                                    If v_ConditionFields(3).e_Keyword <> AutoMarkers.enumAutoMarkerKeyword.amk_Undefined Then
                                        b_Result = o.TaskResources.StartsWith(v_ConditionFields(3).s_StringValue, StringComparison.CurrentCultureIgnoreCase)
                                    End If

                                Case enumAutoMarkerKeyword.amk_EndsWith
                                    If v_ConditionFields(3).e_Keyword <> AutoMarkers.enumAutoMarkerKeyword.amk_Undefined Then
                                        b_Result = o.TaskResources.EndsWith(v_ConditionFields(3).s_StringValue, StringComparison.CurrentCultureIgnoreCase)
                                    End If

                                Case enumAutoMarkerKeyword.amk_Is
                                    If v_ConditionFields(3).e_Keyword <> AutoMarkers.enumAutoMarkerKeyword.amk_Undefined Then
                                        b_Result = (o.TaskResources.ToUpper = v_ConditionFields(3).s_StringValue.ToUpper)
                                    End If

                                ' A blank or unrecognised field 2 tests that task resources
                                ' exist.
                                Case Else
                                    b_Result = o.HasTaskResources

                            End Select

                        ' "none" tests for absence; anything else, blank included, tests for
                        ' presence.
                        Case enumAutoMarkerKeyword.amk_Priority
                            Select Case v_ConditionFields(2).e_Keyword

                                Case enumAutoMarkerKeyword.amk_None
                                    ' Worked case: "$task:priority:no" asks o.NoTaskPriority,
                                    ' because "no" is the short form of none.
                                    b_Result = o.NoTaskPriority

                                Case Else
                                    b_Result = o.HasTaskPriority

                            End Select

                        ' Task start-date rule: field 2 is the qualifier, field 3 a count or a
                        ' unit, and field 4 the unit after a count.
                        Case enumAutoMarkerKeyword.amk_StartDate
                            ' Everything under "$task:startdate" reads its qualifier from field 2.
                            ' Counts and units sit in fields 3 and 4 for overdue, and in fields 2
                            ' and 3 for the plain count form.
                            Select Case v_ConditionFields(2).e_Keyword

                                ' Tested before any presence check, since it asks for a task
                                ' without a start date.
                                Case enumAutoMarkerKeyword.amk_None
                                    b_Result = o.NoTaskStartDate

                                ' "overdue" on its own matches any overdue start date. With a
                                ' count and a unit, the start date must also pass the range
                                ' test with the count made negative.
                                ' "$task:startdate:overdue:2:week" calls IsInXDays(StartDate,
                                ' -14).
                                Case enumAutoMarkerKeyword.amk_Overdue
                                    ' The overdue test runs first, so no count or unit can make a
                                    ' start date that is not overdue match.
                                    If o.HasOverdueTaskStartDate Then
                                        ' If field 3 is not a number, blank included, the
                                        ' overdue test alone decides.
                                        If v_ConditionFields(3).b_IsInteger Then

                                            ' An unrecognised unit leaves the result False.
                                            Select Case v_ConditionFields(4).e_Keyword

                                                ' "overdue:3:day" calls IsInXDays(StartDate, -3).
                                                Case enumAutoMarkerKeyword.amk_Day
                                                    ' i_NegativeValue is used, so "overdue:3:day" and
                                                    ' "overdue:-3:day" behave the same.
                                                    b_Result = o_Calendar.IsInXDays(o.StartDate, v_ConditionFields(3).i_NegativeValue)

                                                ' Weeks count as 7 days, so 3 weeks becomes -21.
                                                Case enumAutoMarkerKeyword.amk_Week
                                                    ' Worked case: "overdue:1:week" passes 7 * -1 = -7.
                                                    b_Result = o_Calendar.IsInXDays(o.StartDate, 7 * v_ConditionFields(3).i_NegativeValue)

                                                ' Months and years go to IsInXMonths and IsInXYears
                                                ' as they are, without conversion to days.
                                                Case enumAutoMarkerKeyword.amk_Month
                                                    ' Worked case: "overdue:2:month" passes -2 to
                                                    ' IsInXMonths.
                                                    b_Result = o_Calendar.IsInXMonths(o.StartDate, v_ConditionFields(3).i_NegativeValue)

                                                Case enumAutoMarkerKeyword.amk_Year
                                                    ' Worked case: "overdue:1:year" passes -1 to
                                                    ' IsInXYears.
                                                    b_Result = o_Calendar.IsInXYears(o.StartDate, v_ConditionFields(3).i_NegativeValue)

                                                Case enumAutoMarkerKeyword.amk_Quarter

                                            End Select
                                        Else
                                            ' Worked case: "$task:startdate:overdue" and
                                            ' "$task:startdate:overdue:soon" both arrive here and
                                            ' match every overdue start date.
                                            b_Result = True

                                        End If
                                    End If

                                ' Catches every field 2 except none and overdue: blank fields,
                                ' period words and numbers.
                                Case Else
                                    ' All remaining qualifiers need a start date, so a task
                                    ' without one never matches them.
                                    If o.HasTaskStartDate Then
                                        ' A second look at field 2, now limited to tasks with a
                                        ' start date. None and overdue cannot reach this Select.
                                        Select Case v_ConditionFields(2).e_Keyword

                                            ' "$task:startdate" with nothing after it matches
                                            ' any task that has a start date.
                                            Case enumAutoMarkerKeyword.amk_Undefined
                                                b_Result = True

                                            ' Field 3 narrows "past" to a period: "past:week"
                                            ' calls IsPastWeek. A blank or unrecognised unit
                                            ' falls back to plain IsPast.
                                            Case enumAutoMarkerKeyword.amk_Past

                                                ' The unit sits in field 3, because field 2 holds
                                                ' "past".
                                                Select Case v_ConditionFields(3).e_Keyword

                                                    Case enumAutoMarkerKeyword.amk_Day
                                                        ' Worked case: "$task:startdate:past:day" calls
                                                        ' IsPastDay with the start date.
                                                        b_Result = o_Calendar.IsPastDay(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Week
                                                        b_Result = o_Calendar.IsPastWeek(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Month
                                                        b_Result = o_Calendar.IsPastMonth(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Quarter
                                                        b_Result = o_Calendar.IsPastQuarter(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                                        b_Result = o_Calendar.IsPastFQuarter(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Year
                                                        b_Result = o_Calendar.IsPastYear(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_FYear
                                                        b_Result = o_Calendar.IsPastFYear(o.StartDate)

                                                    Case Else
                                                        ' Worked case: "$task:startdate:past" and
                                                        ' "$task:startdate:past:soon" both call plain
                                                        ' IsPast.
                                                        b_Result = o_Calendar.IsPast(o.StartDate)

                                                End Select

                                            ' Same as past, using the Future tests.
                                            Case enumAutoMarkerKeyword.amk_Future, enumAutoMarkerKeyword.amk_FloatingTopic

                                                ' Reached by "future" and by "ft", which
                                                ' f_TextToEnum returns as amk_FloatingTopic.
                                                Select Case v_ConditionFields(3).e_Keyword

                                                    Case enumAutoMarkerKeyword.amk_Day
                                                        b_Result = o_Calendar.IsFutureDay(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Week
                                                        b_Result = o_Calendar.IsFutureWeek(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Month
                                                        b_Result = o_Calendar.IsFutureMonth(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Quarter
                                                        b_Result = o_Calendar.IsFutureQuarter(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                                        b_Result = o_Calendar.IsFutureFQuarter(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Year
                                                        b_Result = o_Calendar.IsFutureYear(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_FYear
                                                        b_Result = o_Calendar.IsFutureFYear(o.StartDate)

                                                    Case Else
                                                        ' Worked case: "$task:startdate:future" with no unit
                                                        ' calls IsFuture with the start date.
                                                        b_Result = o_Calendar.IsFuture(o.StartDate)

                                                End Select

                                            ' Today, yesterday and tomorrow take no unit.
                                            Case enumAutoMarkerKeyword.amk_Today
                                                ' Extra fields after today are ignored: "today:week"
                                                ' still calls IsToday.
                                                b_Result = o_Calendar.IsToday(o.StartDate)

                                            Case enumAutoMarkerKeyword.amk_Yesterday
                                                b_Result = o_Calendar.IsYesterday(o.StartDate)

                                            Case enumAutoMarkerKeyword.amk_Tomorrow
                                                b_Result = o_Calendar.IsTomorrow(o.StartDate)

                                            ' Last, this and next need a unit in field 3;
                                            ' without one nothing matches.
                                            Case enumAutoMarkerKeyword.amk_Last
                                                ' There is no Case Else, so "last" with a blank or
                                                ' unknown unit leaves b_Result False, unlike past
                                                ' and future.
                                                Select Case v_ConditionFields(3).e_Keyword

                                                    ' "last:day" is the same test as "yesterday".
                                                    Case enumAutoMarkerKeyword.amk_Day
                                                        b_Result = o_Calendar.IsYesterday(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Week
                                                        b_Result = o_Calendar.IsLastWeek(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Month
                                                        b_Result = o_Calendar.IsLastMonth(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Quarter
                                                        b_Result = o_Calendar.IsLastQuarter(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                                        b_Result = o_Calendar.IsLastFQuarter(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Year
                                                        b_Result = o_Calendar.IsLastYear(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_FYear
                                                        b_Result = o_Calendar.IsLastFYear(o.StartDate)

                                                End Select

                                            Case enumAutoMarkerKeyword.amk_This
                                                ' Also without a Case Else, so "this" on its own
                                                ' matches nothing.
                                                Select Case v_ConditionFields(3).e_Keyword

                                                    ' "this:day" is the same test as "today".
                                                    Case enumAutoMarkerKeyword.amk_Day
                                                        b_Result = o_Calendar.IsToday(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Week
                                                        b_Result = o_Calendar.IsThisWeek(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Month
                                                        b_Result = o_Calendar.IsThisMonth(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Quarter
                                                        b_Result = o_Calendar.IsThisQuarter(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                                        b_Result = o_Calendar.IsThisFQuarter(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Year
                                                        b_Result = o_Calendar.IsThisYear(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_FYear
                                                        b_Result = o_Calendar.IsThisFYear(o.StartDate)

                                                End Select

                                            Case enumAutoMarkerKeyword.amk_Next
                                                ' "next" on its own also matches nothing, because
                                                ' only the listed units assign a result.
                                                Select Case v_ConditionFields(3).e_Keyword

                                                    ' "next:day" is the same test as "tomorrow".
                                                    Case enumAutoMarkerKeyword.amk_Day
                                                        b_Result = o_Calendar.IsTomorrow(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Week
                                                        b_Result = o_Calendar.IsNextWeek(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Month
                                                        b_Result = o_Calendar.IsNextMonth(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Quarter
                                                        b_Result = o_Calendar.IsNextQuarter(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                                        b_Result = o_Calendar.IsNextFQuarter(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Year
                                                        b_Result = o_Calendar.IsNextYear(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_FYear
                                                        b_Result = o_Calendar.IsNextFYear(o.StartDate)

                                                End Select


                                            ' Here field 2 can be a count with its unit in field
                                            ' 3. The count keeps its sign, unlike in the overdue
                                            ' form: "$task:startdate:3:day" calls
                                            ' IsInXDays(StartDate, 3), and "-3:day" passes -3.
                                            Case Else
                                                ' A field 2 that is neither a number nor a listed
                                                ' qualifier leaves the result False.
                                                If v_ConditionFields(2).b_IsInteger Then
                                                    ' Worked case: "$task:startdate:3:week" reads 3 from
                                                    ' field 2 and week from field 3, and passes 21.
                                                    Select Case v_ConditionFields(3).e_Keyword

                                                        Case enumAutoMarkerKeyword.amk_Day
                                                            ' The sign is kept: "-3:day" passes -3, where
                                                            ' "3:day" passes 3.
                                                            b_Result = o_Calendar.IsInXDays(o.StartDate, v_ConditionFields(2).i_Value)

                                                        Case enumAutoMarkerKeyword.amk_Week
                                                            ' 7 days per week, so a count of 2 becomes 14.
                                                            b_Result = o_Calendar.IsInXDays(o.StartDate, 7 * v_ConditionFields(2).i_Value)

                                                        Case enumAutoMarkerKeyword.amk_Month
                                                            ' Worked case: "$task:startdate:6:month" passes 6 to
                                                            ' IsInXMonths.
                                                            b_Result = o_Calendar.IsInXMonths(o.StartDate, v_ConditionFields(2).i_Value)

                                                        Case enumAutoMarkerKeyword.amk_Year
                                                            ' Worked case: "$task:startdate:1:year" passes 1 to
                                                            ' IsInXYears.
                                                            b_Result = o_Calendar.IsInXYears(o.StartDate, v_ConditionFields(2).i_Value)

                                                    End Select

                                                End If

                                        End Select
                                    End If

                            End Select

                        ' Same shape as the start-date rule, using DueDate, HasTaskDueDate and
                        ' HasOverdueTaskDueDate.
                        Case enumAutoMarkerKeyword.amk_DueDate
                            ' Mirrors the start-date branch field for field. Only the wrapper
                            ' properties differ.
                            Select Case v_ConditionFields(2).e_Keyword

                                Case enumAutoMarkerKeyword.amk_None
                                    ' Worked case: "$task:duedate:none" matches a task for which
                                    ' o.NoTaskDueDate is True.
                                    b_Result = o.NoTaskDueDate

                                ' "$task:duedate:overdue:10:day" matches an overdue due date
                                ' that also passes IsInXDays(DueDate, -10).
                                Case enumAutoMarkerKeyword.amk_Overdue
                                    ' The overdue test gates the range test, so a due date that is
                                    ' not overdue never matches, whatever the count.
                                    If o.HasOverdueTaskDueDate Then
                                        If v_ConditionFields(3).b_IsInteger Then
                                            Select Case v_ConditionFields(4).e_Keyword

                                                Case enumAutoMarkerKeyword.amk_Day
                                                    ' Worked case: "overdue:5:day" and "overdue:-5:day"
                                                    ' both pass -5.
                                                    b_Result = o_Calendar.IsInXDays(o.DueDate, v_ConditionFields(3).i_NegativeValue)

                                                Case enumAutoMarkerKeyword.amk_Week
                                                    ' Worked case: "overdue:2:week" passes 7 * -2 = -14.
                                                    b_Result = o_Calendar.IsInXDays(o.DueDate, 7 * v_ConditionFields(3).i_NegativeValue)

                                                Case enumAutoMarkerKeyword.amk_Month
                                                    b_Result = o_Calendar.IsInXMonths(o.DueDate, v_ConditionFields(3).i_NegativeValue)

                                                Case enumAutoMarkerKeyword.amk_Year
                                                    b_Result = o_Calendar.IsInXYears(o.DueDate, v_ConditionFields(3).i_NegativeValue)

                                                Case enumAutoMarkerKeyword.amk_Quarter

                                            End Select
                                        Else
                                            ' No numeric count in field 3, so being overdue is
                                            ' enough.
                                            b_Result = True
                                        End If
                                    End If

                                ' Every remaining qualifier needs a due date first.
                                Case Else
                                    ' Catches blank, period words and counts in field 2. All of
                                    ' them need o.HasTaskDueDate first.
                                    If o.HasTaskDueDate Then

                                        Select Case v_ConditionFields(2).e_Keyword

                                            Case enumAutoMarkerKeyword.amk_Undefined
                                                ' "$task:duedate" with nothing after it matches any
                                                ' task that has a due date.
                                                b_Result = True

                                            Case enumAutoMarkerKeyword.amk_Past
                                                Select Case v_ConditionFields(3).e_Keyword

                                                    Case enumAutoMarkerKeyword.amk_Day
                                                        b_Result = o_Calendar.IsPastDay(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_Week
                                                        b_Result = o_Calendar.IsPastWeek(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_Month
                                                        b_Result = o_Calendar.IsPastMonth(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_Quarter
                                                        b_Result = o_Calendar.IsPastQuarter(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                                        b_Result = o_Calendar.IsPastFQuarter(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_Year
                                                        b_Result = o_Calendar.IsPastYear(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_FYear
                                                        b_Result = o_Calendar.IsPastFYear(o.DueDate)

                                                    Case Else
                                                        ' A blank or unrecognised unit after past falls back
                                                        ' to plain IsPast on the due date.
                                                        b_Result = o_Calendar.IsPast(o.DueDate)

                                                End Select

                                            ' "ft" arrives as amk_FloatingTopic and is treated
                                            ' here as future.
                                            Case enumAutoMarkerKeyword.amk_Future, enumAutoMarkerKeyword.amk_FloatingTopic

                                                Select Case v_ConditionFields(3).e_Keyword

                                                    Case enumAutoMarkerKeyword.amk_Day
                                                        b_Result = o_Calendar.IsFutureDay(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_Week
                                                        b_Result = o_Calendar.IsFutureWeek(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_Month
                                                        b_Result = o_Calendar.IsFutureMonth(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_Quarter
                                                        b_Result = o_Calendar.IsFutureQuarter(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                                        b_Result = o_Calendar.IsFutureFQuarter(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_Year
                                                        b_Result = o_Calendar.IsFutureYear(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_FYear
                                                        b_Result = o_Calendar.IsFutureFYear(o.DueDate)

                                                    Case Else
                                                        ' A blank or unknown unit after future falls back to
                                                        ' plain IsFuture.
                                                        b_Result = o_Calendar.IsFuture(o.DueDate)

                                                End Select

                                            Case enumAutoMarkerKeyword.amk_Today
                                                ' Worked case: "$task:duedate:today" calls IsToday
                                                ' with the due date.
                                                b_Result = o_Calendar.IsToday(o.DueDate)

                                            Case enumAutoMarkerKeyword.amk_Yesterday
                                                b_Result = o_Calendar.IsYesterday(o.DueDate)

                                            Case enumAutoMarkerKeyword.amk_Tomorrow
                                                b_Result = o_Calendar.IsTomorrow(o.DueDate)

                                            Case enumAutoMarkerKeyword.amk_Last
                                                ' Without a listed unit in field 3, "last" leaves
                                                ' the result False.
                                                Select Case v_ConditionFields(3).e_Keyword

                                                    Case enumAutoMarkerKeyword.amk_Day
                                                        b_Result = o_Calendar.IsYesterday(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_Week
                                                        b_Result = o_Calendar.IsLastWeek(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_Month
                                                        b_Result = o_Calendar.IsLastMonth(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_Quarter
                                                        b_Result = o_Calendar.IsLastQuarter(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                                        b_Result = o_Calendar.IsLastFQuarter(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_Year
                                                        b_Result = o_Calendar.IsLastYear(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_FYear
                                                        b_Result = o_Calendar.IsLastFYear(o.DueDate)

                                                End Select

                                            Case enumAutoMarkerKeyword.amk_This
                                                ' Without a listed unit in field 3, "this" leaves
                                                ' the result False.
                                                Select Case v_ConditionFields(3).e_Keyword

                                                    Case enumAutoMarkerKeyword.amk_Day
                                                        b_Result = o_Calendar.IsToday(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_Week
                                                        b_Result = o_Calendar.IsThisWeek(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_Month
                                                        b_Result = o_Calendar.IsThisMonth(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_Quarter
                                                        b_Result = o_Calendar.IsThisQuarter(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                                        b_Result = o_Calendar.IsThisFQuarter(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_Year
                                                        b_Result = o_Calendar.IsThisYear(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_FYear
                                                        b_Result = o_Calendar.IsThisFYear(o.DueDate)

                                                End Select

                                            Case enumAutoMarkerKeyword.amk_Next
                                                ' Without a listed unit in field 3, "next" leaves
                                                ' the result False.
                                                Select Case v_ConditionFields(3).e_Keyword

                                                    Case enumAutoMarkerKeyword.amk_Day
                                                        b_Result = o_Calendar.IsTomorrow(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_Week
                                                        b_Result = o_Calendar.IsNextWeek(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_Month
                                                        b_Result = o_Calendar.IsNextMonth(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_Quarter
                                                        b_Result = o_Calendar.IsNextQuarter(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                                        b_Result = o_Calendar.IsNextFQuarter(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_Year
                                                        b_Result = o_Calendar.IsNextYear(o.DueDate)

                                                    Case enumAutoMarkerKeyword.amk_FYear
                                                        b_Result = o_Calendar.IsNextFYear(o.DueDate)

                                                End Select

                                            Case Else
                                                ' A count with an unknown unit leaves False.
                                                ' Quarter, fquarter and fyear are not listed here.
                                                If v_ConditionFields(2).b_IsInteger Then
                                                    Select Case v_ConditionFields(3).e_Keyword

                                                        Case enumAutoMarkerKeyword.amk_Day
                                                            ' Worked case: "$task:duedate:7:day" passes 7, and
                                                            ' "-7:day" passes -7.
                                                            b_Result = o_Calendar.IsInXDays(o.DueDate, v_ConditionFields(2).i_Value)

                                                        Case enumAutoMarkerKeyword.amk_Week
                                                            ' Worked case: "$task:duedate:4:week" passes 28.
                                                            b_Result = o_Calendar.IsInXDays(o.DueDate, 7 * v_ConditionFields(2).i_Value)

                                                        Case enumAutoMarkerKeyword.amk_Month
                                                            b_Result = o_Calendar.IsInXMonths(o.DueDate, v_ConditionFields(2).i_Value)

                                                        Case enumAutoMarkerKeyword.amk_Year
                                                            b_Result = o_Calendar.IsInXYears(o.DueDate, v_ConditionFields(2).i_Value)

                                                    End Select
                                                End If

                                        End Select
                                    End If

                            End Select

                        ' In a task "date" rule, either date is enough. Each test tries the
                        ' due date first and consults the start date only if the due date is
                        ' missing or did not match.
                        Case enumAutoMarkerKeyword.amk_Date
                            ' Field 2 again holds the qualifier. Each branch below tries the due
                            ' date first and the start date second.
                            Select Case v_ConditionFields(2).e_Keyword

                                Case enumAutoMarkerKeyword.amk_None
                                    ' Worked case: "$task:date:none" matches when o.NoTaskDate is
                                    ' True.
                                    b_Result = o.NoTaskDate


                                ' Requires at least one of the two dates to be overdue.
                                Case enumAutoMarkerKeyword.amk_Overdue
                                    ' Or evaluates both properties, and either overdue date
                                    ' qualifies the topic for the range test below.
                                    If o.HasOverdueTaskStartDate Or o.HasOverdueTaskDueDate Then
                                        If v_ConditionFields(3).b_IsInteger Then
                                            Select Case v_ConditionFields(4).e_Keyword

                                                Case enumAutoMarkerKeyword.amk_Day
                                                    ' The count is checked on the due date first and
                                                    ' then on the start date, each only if that date is
                                                    ' present. So a topic whose start date is the
                                                    ' overdue one can still match through its due date's
                                                    ' range.
                                                    If o.HasTaskDueDate Then b_Result = o_Calendar.IsInXDays(o.DueDate, v_ConditionFields(3).i_NegativeValue)
                                                    ' A due date that is present but out of range leaves
                                                    ' b_Result False, which lets this line try the start
                                                    ' date.
                                                    If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsInXDays(o.StartDate, v_ConditionFields(3).i_NegativeValue)

                                                Case enumAutoMarkerKeyword.amk_Week
                                                    ' Worked case: "overdue:2:week" checks -14 on the
                                                    ' due date and, if that fails, on the start date.
                                                    If o.HasTaskDueDate Then b_Result = o_Calendar.IsInXDays(o.DueDate, 7 * v_ConditionFields(3).i_NegativeValue)
                                                    If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsInXDays(o.StartDate, 7 * v_ConditionFields(3).i_NegativeValue)

                                                Case enumAutoMarkerKeyword.amk_Month
                                                    ' Worked case: "overdue:1:month" passes -1 to
                                                    ' IsInXMonths for each date that is present.
                                                    If o.HasTaskDueDate Then b_Result = o_Calendar.IsInXMonths(o.DueDate, v_ConditionFields(3).i_NegativeValue)
                                                    If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsInXMonths(o.StartDate, v_ConditionFields(3).i_NegativeValue)

                                                Case enumAutoMarkerKeyword.amk_Year
                                                    ' The same due-date-then-start-date order, with the
                                                    ' count in years.
                                                    If o.HasTaskDueDate Then b_Result = o_Calendar.IsInXYears(o.DueDate, v_ConditionFields(3).i_NegativeValue)
                                                    If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsInXYears(o.StartDate, v_ConditionFields(3).i_NegativeValue)

                                                Case enumAutoMarkerKeyword.amk_Quarter

                                            End Select
                                        Else
                                            ' Without a count, any overdue date is enough.
                                            b_Result = True

                                        End If
                                    End If

                                Case Else
                                    ' Requires at least one task date; each check below also
                                    ' tests that its own date exists before reading it.
                                    If o.HasTaskDate Then

                                        ' Each branch below guards its own date with
                                        ' HasTaskDueDate or HasTaskStartDate, because HasTaskDate
                                        ' only shows that at least one exists.
                                        Select Case v_ConditionFields(2).e_Keyword

                                            Case enumAutoMarkerKeyword.amk_Undefined
                                                ' "$task:date" with nothing after it matches any
                                                ' task with at least one date.
                                                b_Result = True

                                            Case enumAutoMarkerKeyword.amk_Past

                                                Select Case v_ConditionFields(3).e_Keyword

                                                    ' The start date is consulted only when the due date
                                                    ' is missing or did not match.
                                                    Case enumAutoMarkerKeyword.amk_Day
                                                        ' Worked case: a task with only a start date skips
                                                        ' the due-date line, and the start-date line then
                                                        ' decides.
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsPastDay(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsPastDay(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Week
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsPastWeek(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsPastWeek(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Month
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsPastMonth(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsPastMonth(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Quarter
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsPastQuarter(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsPastQuarter(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsPastFQuarter(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsPastFQuarter(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Year
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsPastYear(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsPastYear(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_FYear
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsPastFYear(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsPastFYear(o.StartDate)
                                                    ' With a blank or unrecognised unit, plain IsPast is
                                                    ' applied to either date.
                                                    Case Else
                                                        ' A blank or unrecognised unit gives plain IsPast,
                                                        ' tried on the due date and then on the start date.
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsPast(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsPast(o.StartDate)
                                                End Select

                                            Case enumAutoMarkerKeyword.amk_Future, enumAutoMarkerKeyword.amk_FloatingTopic

                                                Select Case v_ConditionFields(3).e_Keyword

                                                    Case enumAutoMarkerKeyword.amk_Day
                                                        ' The same either-date pattern as past, using the
                                                        ' Future tests.
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsFutureDay(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsFutureDay(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Week
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsFutureWeek(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsFutureWeek(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Month
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsFutureMonth(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsFutureMonth(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Quarter
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsFutureQuarter(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsFutureQuarter(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsFutureFQuarter(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsFutureFQuarter(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Year
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsFutureYear(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsFutureYear(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_FYear
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsFutureFYear(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsFutureFYear(o.StartDate)
                                                    Case Else
                                                        ' With no listed unit, plain IsFuture is tried on
                                                        ' each date that is present.
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsFuture(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsFuture(o.StartDate)
                                                End Select

                                            Case enumAutoMarkerKeyword.amk_Yesterday
                                                ' Worked case: the due date is today and the start
                                                ' date yesterday. The due-date test fails and the
                                                ' start-date test succeeds, so
                                                ' "$task:date:yesterday" matches.
                                                If o.HasTaskDueDate Then b_Result = o_Calendar.IsYesterday(o.DueDate)
                                                If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsYesterday(o.StartDate)

                                            Case enumAutoMarkerKeyword.amk_Today
                                                ' Either date falling today is enough.
                                                If o.HasTaskDueDate Then b_Result = o_Calendar.IsToday(o.DueDate)
                                                If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsToday(o.StartDate)

                                            Case enumAutoMarkerKeyword.amk_Tomorrow
                                                ' Either date falling tomorrow is enough.
                                                If o.HasTaskDueDate Then b_Result = o_Calendar.IsTomorrow(o.DueDate)
                                                If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsTomorrow(o.StartDate)

                                            Case enumAutoMarkerKeyword.amk_Last
                                                ' "last" needs a unit in field 3, and without one
                                                ' neither date is tested.
                                                Select Case v_ConditionFields(3).e_Keyword

                                                    Case enumAutoMarkerKeyword.amk_Day
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsYesterday(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsYesterday(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Week
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsLastWeek(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsLastWeek(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Month
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsLastMonth(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsLastMonth(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Quarter
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsLastQuarter(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsLastQuarter(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsLastFQuarter(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsLastFQuarter(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Year
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsLastYear(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsLastYear(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_FYear
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsLastFYear(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsLastFYear(o.StartDate)

                                                End Select

                                            Case enumAutoMarkerKeyword.amk_This
                                                ' "this" needs a unit in field 3, and without one
                                                ' the result stays False.
                                                Select Case v_ConditionFields(3).e_Keyword

                                                    Case enumAutoMarkerKeyword.amk_Day
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsToday(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsToday(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Week
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsThisWeek(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsThisWeek(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Month
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsThisMonth(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsThisMonth(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Quarter
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsThisQuarter(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsThisQuarter(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsThisFQuarter(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsThisFQuarter(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Year
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsThisYear(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsThisYear(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_FYear
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsThisFYear(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsThisFYear(o.StartDate)

                                                End Select


                                            Case enumAutoMarkerKeyword.amk_Next
                                                ' "next" needs a unit in field 3, and without one
                                                ' the result stays False.
                                                Select Case v_ConditionFields(3).e_Keyword

                                                    Case enumAutoMarkerKeyword.amk_Day
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsTomorrow(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsTomorrow(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Week
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsNextWeek(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsNextWeek(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Month
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsNextMonth(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsNextMonth(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Quarter
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsNextQuarter(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsNextQuarter(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsNextFQuarter(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsNextFQuarter(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_Year
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsNextYear(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsNextYear(o.StartDate)

                                                    Case enumAutoMarkerKeyword.amk_FYear
                                                        If o.HasTaskDueDate Then b_Result = o_Calendar.IsNextFYear(o.DueDate)
                                                        If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsNextFYear(o.StartDate)

                                                End Select

                                            ' A count with a unit matches when either date is in
                                            ' range. "$task:date:2:week" tries
                                            ' IsInXDays(DueDate, 14) and then
                                            ' IsInXDays(StartDate, 14).
                                            Case Else
                                                ' A non-numeric field 2 that is not a listed
                                                ' qualifier leaves the result False.
                                                If v_ConditionFields(2).b_IsInteger Then
                                                    Select Case v_ConditionFields(3).e_Keyword

                                                        Case enumAutoMarkerKeyword.amk_Day
                                                            ' Worked case: "$task:date:3:day" tries
                                                            ' IsInXDays(DueDate, 3) and then
                                                            ' IsInXDays(StartDate, 3).
                                                            If o.HasTaskDueDate Then b_Result = o_Calendar.IsInXDays(o.DueDate, v_ConditionFields(2).i_Value)
                                                            If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsInXDays(o.StartDate, v_ConditionFields(2).i_Value)

                                                        Case enumAutoMarkerKeyword.amk_Week
                                                            If o.HasTaskDueDate Then b_Result = o_Calendar.IsInXDays(o.DueDate, 7 * v_ConditionFields(2).i_Value)
                                                            If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsInXDays(o.StartDate, 7 * v_ConditionFields(2).i_Value)

                                                        Case enumAutoMarkerKeyword.amk_Month
                                                            ' Worked case: "$task:date:1:month" passes 1 for
                                                            ' each date that is present.
                                                            If o.HasTaskDueDate Then b_Result = o_Calendar.IsInXMonths(o.DueDate, v_ConditionFields(2).i_Value)
                                                            If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsInXMonths(o.StartDate, v_ConditionFields(2).i_Value)

                                                        Case enumAutoMarkerKeyword.amk_Year
                                                            ' Worked case: "$task:date:2:year" passes 2 for each
                                                            ' date that is present.
                                                            If o.HasTaskDueDate Then b_Result = o_Calendar.IsInXYears(o.DueDate, v_ConditionFields(2).i_Value)
                                                            If Not b_Result Then If o.HasTaskStartDate Then b_Result = o_Calendar.IsInXYears(o.StartDate, v_ConditionFields(2).i_Value)

                                                    End Select

                                                End If

                                        End Select
                                    End If

                            End Select


                        ' In a task "dates" rule, both dates must pass. The rule matches only
                        ' when the due date and the start date pass the same test.
                        Case enumAutoMarkerKeyword.amk_Dates
                            ' Field 2 holds the qualifier. Every test below must hold for the due
                            ' date and for the start date.
                            Select Case v_ConditionFields(2).e_Keyword

                                Case enumAutoMarkerKeyword.amk_None
                                    ' Worked case: "$task:dates:none" matches when o.NoTaskDates
                                    ' is True.
                                    b_Result = o.NoTaskDates

                                ' Both dates must be overdue, and with a count both must also
                                ' pass the range test.
                                Case enumAutoMarkerKeyword.amk_Overdue
                                    ' And evaluates both properties, and a task with only its due
                                    ' date overdue does not qualify.
                                    If o.HasOverdueTaskStartDate And o.HasOverdueTaskDueDate Then
                                        If v_ConditionFields(3).b_IsInteger Then
                                            Select Case v_ConditionFields(4).e_Keyword

                                                Case enumAutoMarkerKeyword.amk_Day
                                                    ' And evaluates both calls even when the first is
                                                    ' False; the result is the same as testing them in
                                                    ' turn.
                                                    b_Result = o_Calendar.IsInXDays(o.DueDate, v_ConditionFields(3).i_NegativeValue) And _
                                                               o_Calendar.IsInXDays(o.StartDate, v_ConditionFields(3).i_NegativeValue)

                                                ' Worked case: "overdue:1:week" requires both dates
                                                ' to pass IsInXDays with -7.
                                                Case enumAutoMarkerKeyword.amk_Week
                                                    b_Result = o_Calendar.IsInXDays(o.DueDate, 7 * v_ConditionFields(3).i_NegativeValue) And _
                                                               o_Calendar.IsInXDays(o.StartDate, 7 * v_ConditionFields(3).i_NegativeValue)

                                                Case enumAutoMarkerKeyword.amk_Month
                                                    b_Result = o_Calendar.IsInXMonths(o.DueDate, v_ConditionFields(3).i_NegativeValue) And _
                                                               o_Calendar.IsInXMonths(o.StartDate, v_ConditionFields(3).i_NegativeValue)

                                                Case enumAutoMarkerKeyword.amk_Year
                                                    b_Result = o_Calendar.IsInXYears(o.DueDate, v_ConditionFields(3).i_NegativeValue) And _
                                                               o_Calendar.IsInXYears(o.StartDate, v_ConditionFields(3).i_NegativeValue)

                                                Case enumAutoMarkerKeyword.amk_Quarter

                                            End Select
                                        Else
                                            ' Without a count, both dates being overdue is enough.
                                            b_Result = True
                                        End If
                                    End If

                                Case Else
                                    ' The branches below read DueDate and StartDate without
                                    ' per-date checks and rely on HasTaskDates.
                                    If o.HasTaskDates Then
                                        ' Only tasks for which o.HasTaskDates is True reach this
                                        ' Select, so the branches read both dates directly.
                                        Select Case v_ConditionFields(2).e_Keyword

                                            Case enumAutoMarkerKeyword.amk_Undefined
                                                ' "$task:dates" with nothing after it matches any
                                                ' task for which o.HasTaskDates is True.
                                                b_Result = True

                                            ' Same units as the start-date rule; each one
                                            ' requires both dates to pass.
                                            Case enumAutoMarkerKeyword.amk_Past
                                                Select Case v_ConditionFields(3).e_Keyword

                                                    ' The start date is tested only after the due date
                                                    ' has passed, so both must qualify.
                                                    Case enumAutoMarkerKeyword.amk_Day
                                                        ' The due date is tested first. When it fails, the
                                                        ' start date is not examined and the result stays
                                                        ' False.
                                                        b_Result = o_Calendar.IsPastDay(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsPastDay(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Week
                                                        b_Result = o_Calendar.IsPastWeek(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsPastWeek(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Month
                                                        b_Result = o_Calendar.IsPastMonth(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsPastMonth(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Quarter
                                                        b_Result = o_Calendar.IsPastQuarter(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsPastQuarter(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                                        b_Result = o_Calendar.IsPastFQuarter(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsPastFQuarter(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Year
                                                        b_Result = o_Calendar.IsPastYear(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsPastYear(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_FYear
                                                        b_Result = o_Calendar.IsPastFYear(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsPastFYear(o.StartDate)
                                                    Case Else
                                                        ' The same rule as a nested If: b_Result stays False
                                                        ' unless the due date is in the past.
                                                        If o_Calendar.IsPast(o.DueDate) Then b_Result = o_Calendar.IsPast(o.StartDate)
                                                End Select

                                            Case enumAutoMarkerKeyword.amk_Future, enumAutoMarkerKeyword.amk_FloatingTopic
                                                Select Case v_ConditionFields(3).e_Keyword

                                                    Case enumAutoMarkerKeyword.amk_Day
                                                        ' The same both-dates pattern as past, using the
                                                        ' Future tests.
                                                        b_Result = o_Calendar.IsFutureDay(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsFutureDay(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Week
                                                        b_Result = o_Calendar.IsFutureWeek(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsFutureWeek(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Month
                                                        b_Result = o_Calendar.IsFutureMonth(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsFutureMonth(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Quarter
                                                        b_Result = o_Calendar.IsFutureQuarter(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsFutureQuarter(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                                        b_Result = o_Calendar.IsFutureFQuarter(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsFutureFQuarter(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Year
                                                        b_Result = o_Calendar.IsFutureYear(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsFutureYear(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_FYear
                                                        b_Result = o_Calendar.IsFutureFYear(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsFutureFYear(o.StartDate)
                                                    Case Else
                                                        ' A single-line form: b_Result is assigned only when
                                                        ' the due date is in the future.
                                                        If o_Calendar.IsFuture(o.DueDate) Then b_Result = o_Calendar.IsFuture(o.StartDate)
                                                End Select

                                            Case enumAutoMarkerKeyword.amk_Yesterday
                                                ' Both dates must fall yesterday; today and tomorrow
                                                ' below follow the same rule.
                                                If o_Calendar.IsYesterday(o.DueDate) Then b_Result = o_Calendar.IsYesterday(o.StartDate)

                                            Case enumAutoMarkerKeyword.amk_Today
                                                ' Both dates must fall today.
                                                If o_Calendar.IsToday(o.DueDate) Then b_Result = o_Calendar.IsToday(o.StartDate)

                                            Case enumAutoMarkerKeyword.amk_Tomorrow
                                                ' Both dates must fall tomorrow.
                                                If o_Calendar.IsTomorrow(o.DueDate) Then b_Result = o_Calendar.IsTomorrow(o.StartDate)

                                            Case enumAutoMarkerKeyword.amk_Last
                                                Select Case v_ConditionFields(3).e_Keyword
                                                    Case enumAutoMarkerKeyword.amk_Day
                                                        ' Worked case: "$task:dates:last:day" needs both
                                                        ' dates to be yesterday.
                                                        b_Result = o_Calendar.IsYesterday(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsYesterday(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Week
                                                        b_Result = o_Calendar.IsLastWeek(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsLastWeek(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Month
                                                        b_Result = o_Calendar.IsLastMonth(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsLastMonth(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Quarter
                                                        b_Result = o_Calendar.IsLastQuarter(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsLastQuarter(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                                        b_Result = o_Calendar.IsLastFQuarter(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsLastFQuarter(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Year
                                                        b_Result = o_Calendar.IsLastYear(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsLastYear(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_FYear
                                                        ' The same both-dates rule, written as a single-line
                                                        ' If.
                                                        If o_Calendar.IsLastFYear(o.DueDate) Then b_Result = o_Calendar.IsLastFYear(o.StartDate)
                                                End Select

                                            Case enumAutoMarkerKeyword.amk_This
                                                Select Case v_ConditionFields(3).e_Keyword

                                                    Case enumAutoMarkerKeyword.amk_Day
                                                        ' Worked case: "$task:dates:this:day" needs both
                                                        ' dates to be today.
                                                        b_Result = o_Calendar.IsToday(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsToday(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Week
                                                        b_Result = o_Calendar.IsThisWeek(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsThisWeek(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Month
                                                        b_Result = o_Calendar.IsThisMonth(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsThisMonth(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Quarter
                                                        b_Result = o_Calendar.IsThisQuarter(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsThisQuarter(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                                        b_Result = o_Calendar.IsThisFQuarter(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsThisFQuarter(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Year
                                                        b_Result = o_Calendar.IsThisYear(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsThisYear(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_FYear
                                                        ' Both dates must fall in this fiscal year, again
                                                        ' written as a single-line If.
                                                        If o_Calendar.IsThisFYear(o.DueDate) Then b_Result = o_Calendar.IsThisFYear(o.StartDate)
                                                End Select

                                            Case enumAutoMarkerKeyword.amk_Next
                                                Select Case v_ConditionFields(3).e_Keyword

                                                    Case enumAutoMarkerKeyword.amk_Day
                                                        ' Worked case: "$task:dates:next:day" needs both
                                                        ' dates to be tomorrow.
                                                        b_Result = o_Calendar.IsTomorrow(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsTomorrow(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Week
                                                        b_Result = o_Calendar.IsNextWeek(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsNextWeek(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Month
                                                        b_Result = o_Calendar.IsNextMonth(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsNextMonth(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Quarter
                                                        b_Result = o_Calendar.IsNextQuarter(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsNextQuarter(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                                        b_Result = o_Calendar.IsNextFQuarter(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsNextFQuarter(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_Year
                                                        b_Result = o_Calendar.IsNextYear(o.DueDate)
                                                        If b_Result Then b_Result = o_Calendar.IsNextYear(o.StartDate)
                                                    Case enumAutoMarkerKeyword.amk_FYear
                                                        ' Both dates must fall in the next fiscal year.
                                                        If o_Calendar.IsNextFYear(o.DueDate) Then b_Result = o_Calendar.IsNextFYear(o.StartDate)
                                                End Select

                                            ' Both dates must be in range: "$task:dates:1:month"
                                            ' needs IsInXMonths with count 1 to hold for
                                            ' StartDate and DueDate.
                                            Case Else
                                                If v_ConditionFields(2).b_IsInteger Then
                                                    Select Case v_ConditionFields(3).e_Keyword
                                                        Case enumAutoMarkerKeyword.amk_Day
                                                            ' Here the start date is passed first. And evaluates
                                                            ' both calls, so the order does not affect the
                                                            ' result.
                                                            b_Result = o_Calendar.IsInXDays(o.StartDate, v_ConditionFields(2).i_Value) And _
                                                                        o_Calendar.IsInXDays(o.DueDate, v_ConditionFields(2).i_Value)

                                                        Case enumAutoMarkerKeyword.amk_Week
                                                            ' Worked case: "$task:dates:2:week" requires both
                                                            ' dates to pass IsInXDays with 14.
                                                            b_Result = o_Calendar.IsInXDays(o.StartDate, 7 * v_ConditionFields(2).i_Value) And _
                                                                        o_Calendar.IsInXDays(o.DueDate, 7 * v_ConditionFields(2).i_Value)

                                                        Case enumAutoMarkerKeyword.amk_Month
                                                            b_Result = o_Calendar.IsInXMonths(o.StartDate, v_ConditionFields(2).i_Value) And _
                                                                        o_Calendar.IsInXMonths(o.DueDate, v_ConditionFields(2).i_Value)

                                                        Case enumAutoMarkerKeyword.amk_Year
                                                            b_Result = o_Calendar.IsInXYears(o.StartDate, v_ConditionFields(2).i_Value) And _
                                                                        o_Calendar.IsInXYears(o.DueDate, v_ConditionFields(2).i_Value)

                                                    End Select

                                                End If

                                        End Select
                                    End If

                            End Select
                    End Select
                End If

            ' Top-level start-date rule using HasStartDate and StartDate. Field 1 is the
            ' qualifier and field 2 the unit, one place earlier than in the task form.
            Case enumAutoMarkerKeyword.amk_StartDate
                ' "none" matches a topic without a start date, so it is checked before
                ' HasStartDate.
                If v_ConditionFields(1).e_Keyword = AutoMarkers.enumAutoMarkerKeyword.amk_None Then
                    ' Worked case: "$startdate:none" or "$startdate:no" matches a topic for which
                    ' HasStartDate is False.
                    b_Result = Not o.HasStartDate

                Else
                    ' Every remaining qualifier needs a start date.
                    If o.HasStartDate Then
                        ' Field 1 is the qualifier. The unit for past, future, last, this and next
                        ' is in field 2.
                        Select Case v_ConditionFields(1).e_Keyword

                            ' A bare "$startdate" matches any topic with a start date.
                            Case enumAutoMarkerKeyword.amk_Undefined
                                ' Any topic with a start date matches "$startdate" written on its
                                ' own.
                                b_Result = True

                            ' Field 2 gives the period: "$startdate:past:month" calls
                            ' IsPastMonth(StartDate).
                            Case enumAutoMarkerKeyword.amk_Past

                                Select Case v_ConditionFields(2).e_Keyword

                                    Case enumAutoMarkerKeyword.amk_Day
                                        ' Worked case: "$startdate:past:day" calls IsPastDay with
                                        ' the start date.
                                        b_Result = o_Calendar.IsPastDay(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Week
                                        b_Result = o_Calendar.IsPastWeek(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Month
                                        b_Result = o_Calendar.IsPastMonth(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Quarter
                                        b_Result = o_Calendar.IsPastQuarter(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                        b_Result = o_Calendar.IsPastFQuarter(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Year
                                        b_Result = o_Calendar.IsPastYear(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_FYear
                                        b_Result = o_Calendar.IsPastFYear(o.StartDate)
                                    ' A blank or unrecognised unit falls back to plain IsPast.
                                    Case Else
                                        ' Worked case: "$startdate:past" calls IsPast with the
                                        ' start date.
                                        b_Result = o_Calendar.IsPast(o.StartDate)
                                End Select

                            ' "future" and "ft" both arrive here, and the unit is read from field
                            ' 2.
                            Case enumAutoMarkerKeyword.amk_Future, enumAutoMarkerKeyword.amk_FloatingTopic
                                Select Case v_ConditionFields(2).e_Keyword

                                    Case enumAutoMarkerKeyword.amk_Day
                                        b_Result = o_Calendar.IsFutureDay(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Week
                                        b_Result = o_Calendar.IsFutureWeek(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Month
                                        b_Result = o_Calendar.IsFutureMonth(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Quarter
                                        b_Result = o_Calendar.IsFutureQuarter(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                        b_Result = o_Calendar.IsFutureFQuarter(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Year
                                        b_Result = o_Calendar.IsFutureYear(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_FYear
                                        b_Result = o_Calendar.IsFutureFYear(o.StartDate)
                                    Case Else
                                        ' Worked case: "$startdate:future" with no unit calls
                                        ' IsFuture.
                                        b_Result = o_Calendar.IsFuture(o.StartDate)
                                End Select

                            ' Single-day qualifiers take no unit.
                            Case enumAutoMarkerKeyword.amk_Yesterday
                                ' Single-day qualifiers ignore field 2.
                                b_Result = o_Calendar.IsYesterday(o.StartDate)

                            Case enumAutoMarkerKeyword.amk_Today
                                b_Result = o_Calendar.IsToday(o.StartDate)

                            Case enumAutoMarkerKeyword.amk_Tomorrow
                                b_Result = o_Calendar.IsTomorrow(o.StartDate)

                            ' Last, this and next need a unit in field 2; without one the
                            ' result stays False.
                            Case enumAutoMarkerKeyword.amk_Last
                                ' There is no Case Else, so "$startdate:last" alone leaves False.
                                Select Case v_ConditionFields(2).e_Keyword

                                    Case enumAutoMarkerKeyword.amk_Day
                                        ' "last:day" calls IsYesterday, the same test as
                                        ' "$startdate:yesterday".
                                        b_Result = o_Calendar.IsYesterday(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Week
                                        b_Result = o_Calendar.IsLastWeek(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Month
                                        b_Result = o_Calendar.IsLastMonth(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Quarter
                                        b_Result = o_Calendar.IsLastQuarter(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                        b_Result = o_Calendar.IsLastFQuarter(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Year
                                        b_Result = o_Calendar.IsLastYear(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_FYear
                                        b_Result = o_Calendar.IsLastFYear(o.StartDate)
                                End Select

                            Case enumAutoMarkerKeyword.amk_This
                                ' "$startdate:this" alone leaves False, and "this:day" calls
                                ' IsToday.
                                Select Case v_ConditionFields(2).e_Keyword

                                    Case enumAutoMarkerKeyword.amk_Day
                                        b_Result = o_Calendar.IsToday(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Week
                                        b_Result = o_Calendar.IsThisWeek(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Month
                                        b_Result = o_Calendar.IsThisMonth(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Quarter
                                        b_Result = o_Calendar.IsThisQuarter(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                        b_Result = o_Calendar.IsThisFQuarter(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Year
                                        b_Result = o_Calendar.IsThisYear(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_FYear
                                        b_Result = o_Calendar.IsThisFYear(o.StartDate)
                                End Select

                            Case enumAutoMarkerKeyword.amk_Next
                                ' "$startdate:next" alone leaves False, and "next:day" calls
                                ' IsTomorrow.
                                Select Case v_ConditionFields(2).e_Keyword

                                    Case enumAutoMarkerKeyword.amk_Day
                                        b_Result = o_Calendar.IsTomorrow(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Week
                                        b_Result = o_Calendar.IsNextWeek(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Month
                                        b_Result = o_Calendar.IsNextMonth(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Quarter
                                        b_Result = o_Calendar.IsNextQuarter(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                        b_Result = o_Calendar.IsNextFQuarter(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Year
                                        b_Result = o_Calendar.IsNextYear(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_FYear
                                        b_Result = o_Calendar.IsNextFYear(o.StartDate)
                                End Select

                            ' Field 1 can be a count with its unit in field 2, sign kept:
                            ' "$startdate:-2:week" calls IsInXDays(StartDate, -14).
                            Case Else
                                ' An unlisted word in field 1, such as "overdue", also arrives
                                ' here and gives False, because it is not numeric.
                                If v_ConditionFields(1).b_IsInteger Then
                                    Select Case v_ConditionFields(2).e_Keyword

                                        Case enumAutoMarkerKeyword.amk_Day
                                            ' Worked case: "$startdate:10:day" passes 10.
                                            b_Result = o_Calendar.IsInXDays(o.StartDate, v_ConditionFields(1).i_Value)

                                        Case enumAutoMarkerKeyword.amk_Week
                                            ' Worked case: "$startdate:3:week" passes 21.
                                            b_Result = o_Calendar.IsInXDays(o.StartDate, 7 * v_ConditionFields(1).i_Value)

                                        Case enumAutoMarkerKeyword.amk_Month
                                            ' Worked case: "$startdate:2:month" passes 2 to
                                            ' IsInXMonths.
                                            b_Result = o_Calendar.IsInXMonths(o.StartDate, v_ConditionFields(1).i_Value)

                                        Case enumAutoMarkerKeyword.amk_Year
                                            ' Worked case: "$startdate:1:year" passes 1 to
                                            ' IsInXYears.
                                            b_Result = o_Calendar.IsInXYears(o.StartDate, v_ConditionFields(1).i_Value)

                                    End Select
                                End If
                        End Select
                    End If
                End If

            ' Same layout as the start-date rule, using DueDate and HasDueDate.
            Case enumAutoMarkerKeyword.amk_DueDate
                ' "none" or "no" in field 1 is tested before the presence check.
                If v_ConditionFields(1).e_Keyword = AutoMarkers.enumAutoMarkerKeyword.amk_None Then
                    ' Worked case: "$duedate:none" matches a topic for which HasDueDate is False.
                    b_Result = Not o.HasDueDate

                Else
                    ' Every remaining qualifier needs a due date.
                    If o.HasDueDate Then
                        Select Case v_ConditionFields(1).e_Keyword

                            Case enumAutoMarkerKeyword.amk_Undefined
                                ' Any topic with a due date matches "$duedate" written on its own.
                                b_Result = True

                            Case enumAutoMarkerKeyword.amk_Past

                                Select Case v_ConditionFields(2).e_Keyword

                                    Case enumAutoMarkerKeyword.amk_Day
                                        b_Result = o_Calendar.IsPastDay(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_Week
                                        b_Result = o_Calendar.IsPastWeek(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_Month
                                        b_Result = o_Calendar.IsPastMonth(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_Quarter
                                        b_Result = o_Calendar.IsPastQuarter(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                        b_Result = o_Calendar.IsPastFQuarter(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_Year
                                        b_Result = o_Calendar.IsPastYear(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_FYear
                                        b_Result = o_Calendar.IsPastFYear(o.DueDate)
                                    Case Else
                                        ' A blank or unrecognised unit falls back to plain IsPast
                                        ' on the due date.
                                        b_Result = o_Calendar.IsPast(o.DueDate)
                                End Select

                            Case enumAutoMarkerKeyword.amk_Future, enumAutoMarkerKeyword.amk_FloatingTopic
                                Select Case v_ConditionFields(2).e_Keyword

                                    Case enumAutoMarkerKeyword.amk_Day
                                        b_Result = o_Calendar.IsFutureDay(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_Week
                                        b_Result = o_Calendar.IsFutureWeek(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_Month
                                        b_Result = o_Calendar.IsFutureMonth(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_Quarter
                                        b_Result = o_Calendar.IsFutureQuarter(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                        b_Result = o_Calendar.IsFutureFQuarter(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_Year
                                        b_Result = o_Calendar.IsFutureYear(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_FYear
                                        b_Result = o_Calendar.IsFutureFYear(o.DueDate)
                                    Case Else
                                        ' A blank or unrecognised unit falls back to plain
                                        ' IsFuture on the due date.
                                        b_Result = o_Calendar.IsFuture(o.DueDate)

                                End Select

                            Case enumAutoMarkerKeyword.amk_Yesterday
                                b_Result = o_Calendar.IsYesterday(o.DueDate)

                            Case enumAutoMarkerKeyword.amk_Today
                                ' Worked case: "$duedate:today" calls IsToday with the due date.
                                b_Result = o_Calendar.IsToday(o.DueDate)

                            Case enumAutoMarkerKeyword.amk_Tomorrow
                                b_Result = o_Calendar.IsTomorrow(o.DueDate)

                            Case enumAutoMarkerKeyword.amk_Last
                                ' Without a listed unit in field 2, "last" leaves False.
                                Select Case v_ConditionFields(2).e_Keyword

                                    Case enumAutoMarkerKeyword.amk_Day
                                        b_Result = o_Calendar.IsYesterday(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_Week
                                        b_Result = o_Calendar.IsLastWeek(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_Month
                                        b_Result = o_Calendar.IsLastMonth(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_Quarter
                                        b_Result = o_Calendar.IsLastQuarter(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                        b_Result = o_Calendar.IsLastFQuarter(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_Year
                                        b_Result = o_Calendar.IsLastYear(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_FYear
                                        b_Result = o_Calendar.IsLastFYear(o.DueDate)
                                End Select

                            Case enumAutoMarkerKeyword.amk_This
                                ' Without a listed unit in field 2, "this" leaves False.
                                Select Case v_ConditionFields(2).e_Keyword

                                    Case enumAutoMarkerKeyword.amk_Day
                                        b_Result = o_Calendar.IsToday(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_Week
                                        b_Result = o_Calendar.IsThisWeek(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_Month
                                        b_Result = o_Calendar.IsThisMonth(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_Quarter
                                        b_Result = o_Calendar.IsThisQuarter(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                        b_Result = o_Calendar.IsThisFQuarter(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_Year
                                        b_Result = o_Calendar.IsThisYear(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_FYear
                                        b_Result = o_Calendar.IsThisFYear(o.DueDate)
                                End Select


                            Case enumAutoMarkerKeyword.amk_Next
                                ' Without a listed unit in field 2, "next" leaves False.
                                Select Case v_ConditionFields(2).e_Keyword

                                    Case enumAutoMarkerKeyword.amk_Day
                                        b_Result = o_Calendar.IsTomorrow(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_Week
                                        b_Result = o_Calendar.IsNextWeek(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_Month
                                        b_Result = o_Calendar.IsNextMonth(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_Quarter
                                        b_Result = o_Calendar.IsNextQuarter(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                        b_Result = o_Calendar.IsNextFQuarter(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_Year
                                        b_Result = o_Calendar.IsNextYear(o.DueDate)
                                    Case enumAutoMarkerKeyword.amk_FYear
                                        b_Result = o_Calendar.IsNextFYear(o.DueDate)
                                End Select

                            ' "$duedate:3:month" calls IsInXMonths(DueDate, 3).
                            Case Else
                                ' A non-numeric field 1 that is not a listed qualifier leaves
                                ' False.
                                If v_ConditionFields(1).b_IsInteger Then
                                    Select Case v_ConditionFields(2).e_Keyword

                                        Case enumAutoMarkerKeyword.amk_Day
                                            ' Worked case: "$duedate:-2:day" passes -2.
                                            b_Result = o_Calendar.IsInXDays(o.DueDate, v_ConditionFields(1).i_Value)

                                        Case enumAutoMarkerKeyword.amk_Week
                                            ' Worked case: "$duedate:2:week" passes 14.
                                            b_Result = o_Calendar.IsInXDays(o.DueDate, 7 * v_ConditionFields(1).i_Value)

                                        Case enumAutoMarkerKeyword.amk_Month
                                            b_Result = o_Calendar.IsInXMonths(o.DueDate, v_ConditionFields(1).i_Value)

                                        Case enumAutoMarkerKeyword.amk_Year
                                            b_Result = o_Calendar.IsInXYears(o.DueDate, v_ConditionFields(1).i_Value)

                                    End Select

                                End If

                        End Select

                    End If
                End If

            ' Either date is enough. The due date is tested first and the start date only if
            ' the due date is missing or did not match.
            Case enumAutoMarkerKeyword.amk_Date
                ' "none" or "no" in field 1 asks for the absence of dates.
                If v_ConditionFields(1).e_Keyword = AutoMarkers.enumAutoMarkerKeyword.amk_None Then
                    ' Worked case: "$date:none" matches only when o.HasDate is False.
                    b_Result = Not o.HasDate

                Else
                    ' Requires at least one date; each check below also tests that its own
                    ' date exists.
                    If o.HasDate Then

                        ' Field 1 is the qualifier. Each branch tries the due date and then the
                        ' start date.
                        Select Case v_ConditionFields(1).e_Keyword

                            Case enumAutoMarkerKeyword.amk_Undefined
                                ' Any topic for which o.HasDate is True matches "$date" written on
                                ' its own.
                                b_Result = True

                            ' "$date:past:week" matches when IsPastWeek holds for either date.
                            Case enumAutoMarkerKeyword.amk_Past
                                Select Case v_ConditionFields(2).e_Keyword

                                    Case enumAutoMarkerKeyword.amk_Day
                                        ' Worked case: a topic with only a start date skips the
                                        ' due-date line, and IsPastDay on the start date decides.
                                        If o.HasDueDate Then b_Result = o_Calendar.IsPastDay(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsPastDay(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Week
                                        If o.HasDueDate Then b_Result = o_Calendar.IsPastWeek(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsPastWeek(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Month
                                        If o.HasDueDate Then b_Result = o_Calendar.IsPastMonth(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsPastMonth(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Quarter
                                        If o.HasDueDate Then b_Result = o_Calendar.IsPastQuarter(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsPastQuarter(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                        If o.HasDueDate Then b_Result = o_Calendar.IsPastFQuarter(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsPastFQuarter(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Year
                                        If o.HasDueDate Then b_Result = o_Calendar.IsPastYear(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsPastYear(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_FYear
                                        If o.HasDueDate Then b_Result = o_Calendar.IsPastFYear(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsPastFYear(o.StartDate)
                                    Case Else
                                        ' A blank or unknown unit gives plain IsPast, tried on
                                        ' each date that is present.
                                        If o.HasDueDate Then b_Result = o_Calendar.IsPast(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsPast(o.StartDate)
                                End Select

                            Case enumAutoMarkerKeyword.amk_Future, enumAutoMarkerKeyword.amk_FloatingTopic

                                Select Case v_ConditionFields(2).e_Keyword

                                    Case enumAutoMarkerKeyword.amk_Day
                                        ' The same either-date pattern as past, using the Future
                                        ' tests.
                                        If o.HasDueDate Then b_Result = o_Calendar.IsFutureDay(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsFutureDay(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Week
                                        If o.HasDueDate Then b_Result = o_Calendar.IsFutureWeek(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsFutureWeek(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Month
                                        If o.HasDueDate Then b_Result = o_Calendar.IsFutureMonth(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsFutureMonth(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Quarter
                                        If o.HasDueDate Then b_Result = o_Calendar.IsFutureQuarter(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsFutureQuarter(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                        If o.HasDueDate Then b_Result = o_Calendar.IsFutureFQuarter(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsFutureFQuarter(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Year
                                        If o.HasDueDate Then b_Result = o_Calendar.IsFutureYear(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsFutureYear(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_FYear
                                        If o.HasDueDate Then b_Result = o_Calendar.IsFutureFYear(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsFutureFYear(o.StartDate)
                                    Case Else
                                        ' A blank or unknown unit gives plain IsFuture on each
                                        ' date that is present.
                                        If o.HasDueDate Then b_Result = o_Calendar.IsFuture(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsFuture(o.StartDate)
                                End Select

                            Case enumAutoMarkerKeyword.amk_Yesterday
                                ' Either date falling yesterday is enough.
                                If o.HasDueDate Then b_Result = o_Calendar.IsYesterday(o.DueDate)
                                If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsYesterday(o.StartDate)

                            Case enumAutoMarkerKeyword.amk_Today
                                ' Either date falling today is enough.
                                If o.HasDueDate Then b_Result = o_Calendar.IsToday(o.DueDate)
                                If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsToday(o.StartDate)

                            Case enumAutoMarkerKeyword.amk_Tomorrow
                                ' Either date falling tomorrow is enough.
                                If o.HasDueDate Then b_Result = o_Calendar.IsTomorrow(o.DueDate)
                                If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsTomorrow(o.StartDate)

                            Case enumAutoMarkerKeyword.amk_Last
                                ' "last" needs a unit in field 2, and without one no date is
                                ' tested.
                                Select Case v_ConditionFields(2).e_Keyword


                                    Case enumAutoMarkerKeyword.amk_Day
                                        If o.HasDueDate Then b_Result = o_Calendar.IsYesterday(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsYesterday(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_Week
                                        If o.HasDueDate Then b_Result = o_Calendar.IsLastWeek(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsLastWeek(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_Month
                                        If o.HasDueDate Then b_Result = o_Calendar.IsLastMonth(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsLastMonth(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_Quarter
                                        If o.HasDueDate Then b_Result = o_Calendar.IsLastQuarter(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsLastQuarter(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                        If o.HasDueDate Then b_Result = o_Calendar.IsLastFQuarter(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsLastFQuarter(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_Year
                                        If o.HasDueDate Then b_Result = o_Calendar.IsLastYear(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsLastYear(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_FYear
                                        If o.HasDueDate Then b_Result = o_Calendar.IsLastFYear(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsLastFYear(o.StartDate)
                                End Select

                            Case enumAutoMarkerKeyword.amk_This
                                ' "this" needs a unit in field 2, and without one the result stays
                                ' False.
                                Select Case v_ConditionFields(2).e_Keyword

                                    Case enumAutoMarkerKeyword.amk_Day
                                        If o.HasDueDate Then b_Result = o_Calendar.IsToday(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsToday(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_Week
                                        If o.HasDueDate Then b_Result = o_Calendar.IsThisWeek(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsThisWeek(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_Month
                                        If o.HasDueDate Then b_Result = o_Calendar.IsThisMonth(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsThisMonth(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_Quarter
                                        If o.HasDueDate Then b_Result = o_Calendar.IsThisQuarter(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsThisQuarter(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                        If o.HasDueDate Then b_Result = o_Calendar.IsThisFQuarter(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsThisFQuarter(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_Year
                                        If o.HasDueDate Then b_Result = o_Calendar.IsThisYear(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsThisYear(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_FYear
                                        If o.HasDueDate Then b_Result = o_Calendar.IsThisFYear(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsThisFYear(o.StartDate)

                                End Select

                            Case enumAutoMarkerKeyword.amk_Next
                                ' "next" needs a unit in field 2, and without one the result stays
                                ' False.
                                Select Case v_ConditionFields(2).e_Keyword

                                    Case enumAutoMarkerKeyword.amk_Day
                                        If o.HasDueDate Then b_Result = o_Calendar.IsTomorrow(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsTomorrow(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_Week
                                        If o.HasDueDate Then b_Result = o_Calendar.IsNextWeek(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsNextWeek(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_Month
                                        If o.HasDueDate Then b_Result = o_Calendar.IsNextMonth(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsNextMonth(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_Quarter
                                        If o.HasDueDate Then b_Result = o_Calendar.IsNextQuarter(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsNextQuarter(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                        If o.HasDueDate Then b_Result = o_Calendar.IsNextFQuarter(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsNextFQuarter(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_Year
                                        If o.HasDueDate Then b_Result = o_Calendar.IsNextYear(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsNextYear(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_FYear
                                        If o.HasDueDate Then b_Result = o_Calendar.IsNextFYear(o.DueDate)
                                        If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsNextFYear(o.StartDate)

                                End Select

                            ' "$date:5:day" matches when IsInXDays(DueDate, 5) or
                            ' IsInXDays(StartDate, 5) holds.
                            Case Else
                                ' A non-numeric field 1 that is not a listed qualifier leaves
                                ' False.
                                If v_ConditionFields(1).b_IsInteger Then
                                    Select Case v_ConditionFields(2).e_Keyword

                                        Case enumAutoMarkerKeyword.amk_Day
                                            If o.HasDueDate Then b_Result = o_Calendar.IsInXDays(o.DueDate, v_ConditionFields(1).i_Value)
                                            If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsInXDays(o.StartDate, v_ConditionFields(1).i_Value)

                                        Case enumAutoMarkerKeyword.amk_Week
                                            ' Worked case: "$date:1:week" tries 7 on the due date
                                            ' and then on the start date.
                                            If o.HasDueDate Then b_Result = o_Calendar.IsInXDays(o.DueDate, 7 * v_ConditionFields(1).i_Value)
                                            If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsInXDays(o.StartDate, 7 * v_ConditionFields(1).i_Value)

                                        Case enumAutoMarkerKeyword.amk_Month
                                            ' Worked case: "$date:3:month" passes 3 for each date
                                            ' that is present.
                                            If o.HasDueDate Then b_Result = o_Calendar.IsInXMonths(o.DueDate, v_ConditionFields(1).i_Value)
                                            If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsInXMonths(o.StartDate, v_ConditionFields(1).i_Value)

                                        Case enumAutoMarkerKeyword.amk_Year
                                            If o.HasDueDate Then b_Result = o_Calendar.IsInXYears(o.DueDate, v_ConditionFields(1).i_Value)
                                            If Not b_Result Then If o.HasStartDate Then b_Result = o_Calendar.IsInXYears(o.StartDate, v_ConditionFields(1).i_Value)

                                    End Select

                                End If

                        End Select

                    End If
                End If

            ' Both dates: every test must hold for the due date and for the start date.
            Case enumAutoMarkerKeyword.amk_Dates
                ' "none" or "no" in field 1 asks for the absence of dates.
                If v_ConditionFields(1).e_Keyword = AutoMarkers.enumAutoMarkerKeyword.amk_None Then
                    ' Worked case: "$dates:none" matches when o.HasDates is False.
                    b_Result = Not o.HasDates

                Else
                    ' The branches below read both dates without per-date checks and rely on
                    ' HasDates.
                    If o.HasDates Then

                        ' Field 1 is the qualifier, and field 2 is the unit or the count's unit.
                        Select Case v_ConditionFields(1).e_Keyword

                            Case enumAutoMarkerKeyword.amk_Undefined
                                ' Any topic for which o.HasDates is True matches "$dates" written
                                ' on its own.
                                b_Result = True

                            ' "$dates:past" without a unit needs IsPast to hold for both
                            ' dates.
                            Case enumAutoMarkerKeyword.amk_Past
                                Select Case v_ConditionFields(2).e_Keyword

                                    Case enumAutoMarkerKeyword.amk_Day
                                        ' The due date is tested first. If it fails, the start
                                        ' date is skipped and the result stays False.
                                        b_Result = o_Calendar.IsPastDay(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsPastDay(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Week
                                        b_Result = o_Calendar.IsPastWeek(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsPastWeek(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Month
                                        b_Result = o_Calendar.IsPastMonth(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsPastMonth(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Quarter
                                        b_Result = o_Calendar.IsPastQuarter(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsPastQuarter(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                        b_Result = o_Calendar.IsPastFQuarter(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsPastFQuarter(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Year
                                        b_Result = o_Calendar.IsPastYear(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsPastYear(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_FYear
                                        b_Result = o_Calendar.IsPastFYear(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsPastFYear(o.StartDate)
                                    Case Else
                                        ' A single-line form: b_Result changes only when the due
                                        ' date is in the past.
                                        If o_Calendar.IsPast(o.DueDate) Then b_Result = o_Calendar.IsPast(o.StartDate)

                                End Select

                            Case enumAutoMarkerKeyword.amk_Future, enumAutoMarkerKeyword.amk_FloatingTopic

                                Select Case v_ConditionFields(2).e_Keyword

                                    Case enumAutoMarkerKeyword.amk_Day
                                        ' The same both-dates pattern as past, using the Future
                                        ' tests.
                                        b_Result = o_Calendar.IsFutureDay(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsFutureDay(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Week
                                        b_Result = o_Calendar.IsFutureWeek(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsFutureWeek(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Month
                                        b_Result = o_Calendar.IsFutureMonth(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsFutureMonth(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Quarter
                                        b_Result = o_Calendar.IsFutureQuarter(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsFutureQuarter(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                        b_Result = o_Calendar.IsFutureFQuarter(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsFutureFQuarter(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Year
                                        b_Result = o_Calendar.IsFutureYear(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsFutureYear(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_FYear
                                        b_Result = o_Calendar.IsFutureFYear(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsFutureFYear(o.StartDate)
                                    Case Else
                                        ' A single-line form: b_Result changes only when the due
                                        ' date is in the future.
                                        If o_Calendar.IsFuture(o.DueDate) Then b_Result = o_Calendar.IsFuture(o.StartDate)
                                End Select

                            Case enumAutoMarkerKeyword.amk_Yesterday
                                ' Both dates must fall yesterday.
                                If o_Calendar.IsYesterday(o.DueDate) Then b_Result = o_Calendar.IsYesterday(o.StartDate)

                            Case enumAutoMarkerKeyword.amk_Today
                                ' Both dates must fall today.
                                If o_Calendar.IsToday(o.DueDate) Then b_Result = o_Calendar.IsToday(o.StartDate)

                            Case enumAutoMarkerKeyword.amk_Tomorrow
                                ' Both dates must fall tomorrow.
                                If o_Calendar.IsTomorrow(o.DueDate) Then b_Result = o_Calendar.IsTomorrow(o.StartDate)

                            Case enumAutoMarkerKeyword.amk_Last
                                Select Case v_ConditionFields(2).e_Keyword

                                    Case enumAutoMarkerKeyword.amk_Day
                                        ' Worked case: "$dates:last:day" needs both dates to be
                                        ' yesterday.
                                        b_Result = o_Calendar.IsYesterday(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsYesterday(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_Week
                                        b_Result = o_Calendar.IsLastWeek(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsLastWeek(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_Month
                                        b_Result = o_Calendar.IsLastMonth(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsLastMonth(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_Quarter
                                        b_Result = o_Calendar.IsLastQuarter(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsLastQuarter(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                        b_Result = o_Calendar.IsLastFQuarter(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsLastFQuarter(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_Year
                                        b_Result = o_Calendar.IsLastYear(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsLastYear(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_FYear
                                        ' The same both-dates rule, written as a single-line If.
                                        If o_Calendar.IsLastFYear(o.DueDate) Then b_Result = o_Calendar.IsLastFYear(o.StartDate)

                                End Select

                            Case enumAutoMarkerKeyword.amk_This
                                Select Case v_ConditionFields(2).e_Keyword

                                    Case enumAutoMarkerKeyword.amk_Day
                                        ' Worked case: "$dates:this:day" needs both dates to be
                                        ' today.
                                        b_Result = o_Calendar.IsToday(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsToday(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_Week
                                        b_Result = o_Calendar.IsThisWeek(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsThisWeek(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_Month
                                        b_Result = o_Calendar.IsThisMonth(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsThisMonth(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_Quarter
                                        b_Result = o_Calendar.IsThisQuarter(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsThisQuarter(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                        b_Result = o_Calendar.IsThisFQuarter(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsThisFQuarter(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_Year
                                        b_Result = o_Calendar.IsThisYear(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsThisYear(o.StartDate)

                                    Case enumAutoMarkerKeyword.amk_FYear
                                        ' Both dates must fall in this fiscal year.
                                        If o_Calendar.IsThisFYear(o.DueDate) Then b_Result = o_Calendar.IsThisFYear(o.StartDate)

                                End Select

                            Case enumAutoMarkerKeyword.amk_Next
                                Select Case v_ConditionFields(2).e_Keyword

                                    Case enumAutoMarkerKeyword.amk_Day
                                        ' Worked case: "$dates:next:day" needs both dates to be
                                        ' tomorrow.
                                        b_Result = o_Calendar.IsTomorrow(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsTomorrow(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Week
                                        b_Result = o_Calendar.IsNextWeek(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsNextWeek(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Month
                                        b_Result = o_Calendar.IsNextMonth(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsNextMonth(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Quarter
                                        b_Result = o_Calendar.IsNextQuarter(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsNextQuarter(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_FQuarter
                                        b_Result = o_Calendar.IsNextFQuarter(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsNextFQuarter(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_Year
                                        b_Result = o_Calendar.IsNextYear(o.DueDate)
                                        If b_Result Then b_Result = o_Calendar.IsNextYear(o.StartDate)
                                    Case enumAutoMarkerKeyword.amk_FYear
                                        ' Both dates must fall in the next fiscal year.
                                        If o_Calendar.IsNextFYear(o.DueDate) Then b_Result = o_Calendar.IsNextFYear(o.StartDate)
                                End Select

                            ' Both dates must pass: "$dates:1:year" needs IsInXYears with
                            ' count 1 to hold for DueDate and StartDate.
                            Case Else
                                ' A non-numeric field 1 that is not a listed qualifier leaves
                                ' False.
                                If v_ConditionFields(1).b_IsInteger Then
                                    Select Case v_ConditionFields(2).e_Keyword

                                        Case enumAutoMarkerKeyword.amk_Day
                                            ' Worked case: "$dates:5:day" needs IsInXDays with 5
                                            ' to hold for both dates. And evaluates both calls.
                                            b_Result = o_Calendar.IsInXDays(o.DueDate, v_ConditionFields(1).i_Value) And _
                                                            o_Calendar.IsInXDays(o.StartDate, v_ConditionFields(1).i_Value)

                                        Case enumAutoMarkerKeyword.amk_Week
                                            ' Worked case: "$dates:2:week" needs 14 to hold for
                                            ' both dates.
                                            b_Result = o_Calendar.IsInXDays(o.DueDate, 7 * v_ConditionFields(1).i_Value) And _
                                                            o_Calendar.IsInXDays(o.StartDate, 7 * v_ConditionFields(1).i_Value)

                                        Case enumAutoMarkerKeyword.amk_Month
                                            b_Result = o_Calendar.IsInXMonths(o.DueDate, v_ConditionFields(1).i_Value) And _
                                                            o_Calendar.IsInXMonths(o.StartDate, v_ConditionFields(1).i_Value)

                                        Case enumAutoMarkerKeyword.amk_Year
                                            b_Result = o_Calendar.IsInXYears(o.DueDate, v_ConditionFields(1).i_Value) And _
                                                            o_Calendar.IsInXYears(o.StartDate, v_ConditionFields(1).i_Value)

                                    End Select

                                End If
                        End Select
                    End If
                End If

            ' Text rule: field 1 is a font flag, an operator, or the whole text to match.
            Case enumAutoMarkerKeyword.amk_Text

                ' Font flags ignore fields 2 to 4.
                Select Case v_ConditionFields(1).e_Keyword

                    ' Font flags need nothing after them, so "$text:bold" and "$text:bold:x" give
                    ' the same result.
                    Case enumAutoMarkerKeyword.amk_Bold
                        ' The result comes straight from the wrapper's font property.
                        b_Result = o.FontBold

                    Case enumAutoMarkerKeyword.amk_Italic
                        b_Result = o.FontItalic

                    Case enumAutoMarkerKeyword.amk_Underline
                        b_Result = o.FontUnderline

                    Case enumAutoMarkerKeyword.amk_Strikethrough
                        b_Result = o.FontStrikethrough

                    ' A blank field 2 leaves the result False; the same holds for the other
                    ' operators below.
                    Case enumAutoMarkerKeyword.amk_Contains
                        If v_ConditionFields(2).e_Keyword <> AutoMarkers.enumAutoMarkerKeyword.amk_Undefined Then
                            ' A quoted value passes False as the first argument of o.Text and
                            ' is compared case-sensitively. An unquoted value passes True and
                            ' is compared ignoring case.
                            If v_ConditionFields(2).b_IsQuoted Then
                                ' Quoted: o.Text(False) is searched case-sensitively for the value
                                ' as typed.
                                b_Result = o.Text(False).IndexOf(v_ConditionFields(2).s_StringValue, StringComparison.CurrentCulture) >= 0
                            Else
                                ' Unquoted: the value arrives lowercased, and the comparison
                                ' ignores case anyway.
                                b_Result = o.Text(True).IndexOf(v_ConditionFields(2).s_StringValue, StringComparison.CurrentCultureIgnoreCase) >= 0
                            End If
                        End If

                    Case enumAutoMarkerKeyword.amk_StartsWith
                        If v_ConditionFields(2).e_Keyword <> AutoMarkers.enumAutoMarkerKeyword.amk_Undefined Then
                            If v_ConditionFields(2).b_IsQuoted Then
                                ' Worked case: "$text:sw:'To'" matches text beginning with "To"
                                ' but not with "to".
                                b_Result = o.Text(False).StartsWith(v_ConditionFields(2).s_StringValue, StringComparison.CurrentCulture)
                            Else
                                b_Result = o.Text(True).StartsWith(v_ConditionFields(2).s_StringValue, StringComparison.CurrentCultureIgnoreCase)
                            End If
                        End If

                    Case enumAutoMarkerKeyword.amk_EndsWith
                        If v_ConditionFields(2).e_Keyword <> AutoMarkers.enumAutoMarkerKeyword.amk_Undefined Then
                            If v_ConditionFields(2).b_IsQuoted Then
                                ' Worked case: "$text:ew:'?'" matches text ending with a question
                                ' mark.
                                b_Result = o.Text(False).EndsWith(v_ConditionFields(2).s_StringValue, StringComparison.CurrentCulture)
                            Else
                                b_Result = o.Text(True).EndsWith(v_ConditionFields(2).s_StringValue, StringComparison.CurrentCultureIgnoreCase)
                            End If
                        End If

                    ' Exact match on the full text; for unquoted values both sides are
                    ' uppercased first.
                    Case enumAutoMarkerKeyword.amk_Is
                        If v_ConditionFields(2).e_Keyword <> AutoMarkers.enumAutoMarkerKeyword.amk_Undefined Then
                            If v_ConditionFields(2).b_IsQuoted Then
                                ' Quoted: exact equality with o.Text(False).
                                b_Result = (o.Text(False) = v_ConditionFields(2).s_StringValue)
                            Else
                                ' Unquoted: both sides are uppercased before the comparison.
                                b_Result = (o.Text(True).ToUpper = v_ConditionFields(2).s_StringValue.ToUpper)
                            End If
                        End If

                    ' Field 1 is taken as the full text: "$text:done" matches when
                    ' o.Text(True, ...) equals "done", ignoring case. A bare "$text" leaves
                    ' the result False, unlike a bare "$hyperlink" or "$label".
                    Case Else
                        ' A blank field 1 skips both comparisons, so a bare "$text" stays False.
                        If v_ConditionFields(1).e_Keyword <> AutoMarkers.enumAutoMarkerKeyword.amk_Undefined Then
                            If v_ConditionFields(1).b_IsQuoted Then
                                ' Worked case: "$text:'Done'" compares o.Text(False) with "Done"
                                ' exactly.
                                b_Result = (o.Text(False) = v_ConditionFields(1).s_StringValue)
                            Else
                                b_Result = (o.Text(True).ToUpper = v_ConditionFields(1).s_StringValue.ToUpper)
                            End If
                        End If
                End Select

            ' For a Key rule, o.Text receives the operator and the value, and a non-empty
            ' result counts as a match. Quoting is ignored here: True is always passed, and
            ' unquoted values arrive already lowercased.
            Case enumAutoMarkerKeyword.amk_Key

                ' Field 1 picks the mode. Any word other than the four operators is taken as the
                ' value.
                Select Case v_ConditionFields(1).e_Keyword

                    ' All four operators go through the same call, and o.Text decides how the
                    ' value is matched.
                    Case enumAutoMarkerKeyword.amk_Is, enumAutoMarkerKeyword.amk_Contains, _
                            enumAutoMarkerKeyword.amk_StartsWith, enumAutoMarkerKeyword.amk_EndsWith
                        ' A blank value in field 2 leaves False, so "$key:is" matches nothing.
                        If v_ConditionFields(2).e_Keyword <> AutoMarkers.enumAutoMarkerKeyword.amk_Undefined Then
                            ' Renumbering the four operator members would change the value that
                            ' o.Text receives here.
                            b_Result = (o.Text(True, v_ConditionFields(1).e_Keyword, v_ConditionFields(2).s_StringValue).Length > 0)
                        End If


                    ' With no operator, field 1 is the value and amk_Is is the mode, so
                    ' "$key:abc" behaves like "$key:is:abc".
                    Case Else
                        ' Worked case: "$key:Blue" is unquoted, so o.Text receives "blue" together
                        ' with amk_Is.
                        If v_ConditionFields(1).e_Keyword <> AutoMarkers.enumAutoMarkerKeyword.amk_Undefined Then
                            ' A blank field 1 leaves the result False.
                            b_Result = (o.Text(True, enumAutoMarkerKeyword.amk_Is, v_ConditionFields(1).s_StringValue).Length > 0)
                        End If
                End Select

            ' Nothing below matches a topic without a label.
            Case enumAutoMarkerKeyword.amk_Label

                ' o.HasTopicLabel gates every case, so the label text is read only when a label
                ' exists.
                If o.HasTopicLabel Then

                    Select Case v_ConditionFields(1).e_Keyword


                        Case enumAutoMarkerKeyword.amk_Contains
                            If v_ConditionFields(2).e_Keyword <> AutoMarkers.enumAutoMarkerKeyword.amk_Undefined Then
                                If v_ConditionFields(2).b_IsQuoted Then
                                    ' Quoted: case-sensitive search of the label for the value as
                                    ' typed.
                                    b_Result = o.TopicLabel.IndexOf(v_ConditionFields(2).s_StringValue, StringComparison.CurrentCulture) >= 0
                                Else
                                    ' Unquoted: the search ignores case.
                                    b_Result = o.TopicLabel.IndexOf(v_ConditionFields(2).s_StringValue, StringComparison.CurrentCultureIgnoreCase) >= 0
                                End If
                            End If

                        Case enumAutoMarkerKeyword.amk_StartsWith
                            If v_ConditionFields(2).e_Keyword <> AutoMarkers.enumAutoMarkerKeyword.amk_Undefined Then
                                If v_ConditionFields(2).b_IsQuoted Then
                                    ' Worked case: "$label:sw:'Q'" matches labels that start with
                                    ' an upper-case Q.
                                    b_Result = o.TopicLabel.StartsWith(v_ConditionFields(2).s_StringValue, StringComparison.CurrentCulture)
                                Else
                                    b_Result = o.TopicLabel.StartsWith(v_ConditionFields(2).s_StringValue, StringComparison.CurrentCultureIgnoreCase)
                                End If
                            End If

                        Case enumAutoMarkerKeyword.amk_EndsWith
                            If v_ConditionFields(2).e_Keyword <> AutoMarkers.enumAutoMarkerKeyword.amk_Undefined Then
                                If v_ConditionFields(2).b_IsQuoted Then
                                    ' Quoted: case-sensitive suffix test on the label.
                                    b_Result = o.TopicLabel.EndsWith(v_ConditionFields(2).s_StringValue, StringComparison.CurrentCulture)
                                Else
                                    b_Result = o.TopicLabel.EndsWith(v_ConditionFields(2).s_StringValue, StringComparison.CurrentCultureIgnoreCase)
                                End If
                            End If

                        ' There is no blank check here: a missing value compares the label
                        ' with "".
                        Case enumAutoMarkerKeyword.amk_Is
                            If v_ConditionFields(2).b_IsQuoted Then
                                ' Quoted: exact, case-sensitive equality with the label.
                                b_Result = (o.TopicLabel = v_ConditionFields(2).s_StringValue)
                            Else
                                ' Unquoted: both sides are uppercased before the comparison.
                                b_Result = (o.TopicLabel.ToUpper = v_ConditionFields(2).s_StringValue.ToUpper)
                            End If

                        ' Field 1 is taken as the whole label.
                        Case Else
                            ' Worked case: "$label:urgent" matches a label of "URGENT".
                            If v_ConditionFields(1).e_Keyword <> AutoMarkers.enumAutoMarkerKeyword.amk_Undefined Then
                                If v_ConditionFields(1).b_IsQuoted Then
                                    b_Result = (o.TopicLabel = v_ConditionFields(1).s_StringValue)
                                Else
                                    b_Result = (o.TopicLabel.ToUpper = v_ConditionFields(1).s_StringValue.ToUpper)
                                End If
                            Else
                                ' A bare "$label" matches any labelled topic.
                                b_Result = True
                            End If

                    End Select
                End If

            ' Field 0 only. The wrapper decides whether a fill colour is set.
            Case enumAutoMarkerKeyword.amk_FillColor
                ' Fill-colour rules never match for marker group type 1.
                If e_GroupType <> Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor Then
                    ' Reached only when the marker is not in the fill-colour group type.
                    b_Result = o.HasFillColor
                End If

            Case enumAutoMarkerKeyword.amk_FontColor
                ' Font-colour rules never match for marker group type 2.
                If e_GroupType <> Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeFontColor Then
                    ' Reached only when the marker is not in the font-colour group type.
                    b_Result = o.HasTextColor
                End If

            ' Topic-type rules ignore fields 1 to 4.
            Case enumAutoMarkerKeyword.amk_CentralTopic
                ' Topic-type checks take no arguments, and each calls one wrapper property.
                b_Result = o.IsCentralTopic

            Case enumAutoMarkerKeyword.amk_MainTopic
                b_Result = o.IsMainTopic

            Case enumAutoMarkerKeyword.amk_FloatingTopic
                ' Reached only when field 0 is "floatingtopic" or "ft". As an argument in the date
                ' rules, the same keyword means future.
                b_Result = o.IsFloatingTopic

            Case enumAutoMarkerKeyword.amk_CalloutTopic
                b_Result = o.IsCalloutTopic

            Case enumAutoMarkerKeyword.amk_SummaryTopic
                b_Result = o.IsSummaryTopic

            Case enumAutoMarkerKeyword.amk_Level
                ' Level needs a non-negative number in field 1. A negative, non-numeric or
                ' blank field gives False. "$level:2.5" is rounded to 2 before the comparison.
                If v_ConditionFields(1).b_IsInteger AndAlso v_ConditionFields(1).i_Value >= 0 Then
                    ' Worked case: "$level:0" compares 0 with o.Level, and "$level:-1" never
                    ' reaches this comparison.
                    b_Result = (v_ConditionFields(1).i_Value = o.Level)
                End If

        End Select

        ' Clears only the local alias.
        o = Nothing

        ' b_Result is False unless a branch above set it.
        Return b_Result

    End Function

    ''' <summary>
    ''' Debug text for a parsed rule: one bracketed group per field showing its text, keyword
    ''' name, quoting and spaces. b_IsInteger, i_Value and i_NegativeValue are not shown. The
    ''' array needs at least N_MaxAutoFields entries.
    ''' </summary>
    Friend Function f_DumpConditionFields(ByRef v_ConditionFields() As structConditionField) As String
        ' Loop index over the fields, also printed as the field number.
        Dim i_Count As Integer
        ' Starts empty and grows by one bracketed group for each field.
        Dim s_Result As String = ""

        ' Indexes 0 to 4 are read without a bounds check, so a shorter array throws
        ' IndexOutOfRangeException. e_Keyword.ToString prints the member name, such as amk_Task.
        For i_Count = 0 To AutoMarkers.N_MaxAutoFields - 1
            ' %1% to %5% take the five values listed; the last four arguments are the literal
            ' strings "%6%" to "%9%".
            s_Result &= Commons.f_Format("[Field %1% Text=<%2%> Enum=%3% IsQuoted=%4% ContainsSpaces=%5%] ", _
                                         i_Count.ToString, _
                                         v_ConditionFields(i_Count).s_StringValue, _
                                         v_ConditionFields(i_Count).e_Keyword.ToString, _
                                         v_ConditionFields(i_Count).b_IsQuoted.ToString, _
                                         v_ConditionFields(i_Count).b_ContainsSpaces.ToString)
        Next

        ' Each group ends with a space, so the returned text carries a trailing space.
        Return s_Result

    End Function

#End Region

End Module

#End Region

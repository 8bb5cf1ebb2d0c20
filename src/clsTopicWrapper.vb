' Wraps one MindManager topic and its task so that other code can ask yes/no and value questions
' about icons, text, font, notes, dates, progress, priority, resources, duration, hyperlinks and
' legends. Almost every property reads the interop object once into a Static local, and VB keeps
' such locals per instance, so each wrapper holds a snapshot of each value as it stood when that
' value was first read. Derived properties build on the basic ones. The Task-prefixed ones are
' further gated by whether the topic counts as a task and whether completed tasks are hidden. Text
' is the one member that writes back, stripping a keyword from the topic text with topic events
' suspended. Dump reads nearly everything into a report, and Destroy drops the held references.
Option Strict On
Option Explicit On

Imports Mindjet


Friend Class clsTopicWrapper

	'	=========================================================
	'	=========================================================

	Friend Sub Destroy()
		' Only these four fields are cleared. Values already stored in Static locals stay as they
		' are, while any property not yet evaluated would now read through references that are
		' Nothing.
		m__Icons = Nothing
		m__TextLabels = Nothing
		m__Task = Nothing
		m__Topic = Nothing
	End Sub

	''' <summary>
	''' The task reference is taken only when a topic is supplied, so a Nothing topic leaves both
	''' fields Nothing. The hide flag is stored for f_TaskFinishNotHidden, which every Task-prefixed
	''' Has/No property passes through.
	''' </summary>
	Friend Sub New(ByVal m_Topic As MindManager.Interop.Topic, ByVal b_HideCompletedTasks As Boolean)
		m__Topic = m_Topic
		If (Not m__Topic Is Nothing) Then m__Task = m__Topic.Task
		b__HideCompletedTasks = b_HideCompletedTasks
	End Sub

	'	================================================
	'	*** MM topic object ***
	'	================================================

	Private m__Topic As MindManager.Interop.Topic = Nothing
	Friend ReadOnly Property Topic() As MindManager.Interop.Topic
		Get
			' Returns the topic as passed to New, or Nothing once Destroy has run.
			Return m__Topic
		End Get
	End Property

	'	=========================================================
	'	*** MM task object ***
	'	=========================================================

	Private m__Task As MindManager.Interop.Task = Nothing

	'	=========================================================
	'	*** Topic icons object ***
	'	=========================================================
	Private m__Icons As MindManager.Interop.Icons = Nothing
	''' <summary>
	''' Fetched lazily into m__Icons. The collection obtained on the first call is kept and returned
	''' on every later call, whatever flag is passed then. Because this is the Default property,
	''' wrapper(False) is a call to it.
	''' </summary>
	Default Friend ReadOnly Property Icons(ByVal b_IncludeAutomatic As Boolean) As MindManager.Interop.Icons
		Get
			If m__Icons Is Nothing Then
				m__Icons = m__Topic.Icons(b_IncludeAutomatic)
			End If
			Return m__Icons
		End Get
	End Property
	Friend ReadOnly Property HasIcons() As Boolean
		Get
			' Counts the collection fetched with False, and the count result is cached on first
			' read, so icons added later are not seen.
			Static b_Result As Boolean = Icons(False).Count > 0
			Return b_Result
		End Get
	End Property
	Friend ReadOnly Property ContainsStockIcon(ByVal e_Icon As MindManager.Interop.MmStockIcon) As Boolean
		Get
			' AndAlso checks HasIcons first, so a topic without icons answers False without
			' searching the collection; ContainsCustomIcon below follows the same order.
			Return HasIcons AndAlso Icons(False).ContainsStockIcon(e_Icon)
		End Get
	End Property
	Friend ReadOnly Property ContainsCustomIcon(ByVal s_Sig As String) As Boolean
		Get
			' The signature string is passed through unchanged to the icons collection's own
			' lookup.
			Return HasIcons AndAlso Icons(False).ContainsCustomIcon(s_Sig)
		End Get
	End Property

	'	=========================================================
	'	*** Topic text labels object ***
	'	=========================================================

	Private m__TextLabels As MindManager.Interop.TextLabels = Nothing
	Friend ReadOnly Property TextLabels() As MindManager.Interop.TextLabels
		Get
			' Fetched once on first use and kept in m__TextLabels until Destroy clears it.
			If m__TextLabels Is Nothing Then
				m__TextLabels = m__Topic.TextLabels
			End If
			Return m__TextLabels
		End Get
	End Property

	'	=========================================================
	'	*** Central topic ***
	'	=========================================================
	Friend ReadOnly Property IsCentralTopic() As Boolean
		Get
			' Each topic-kind flag here and below is read from the topic once and cached, so a
			' topic that is moved or changes kind after the first read keeps its earlier answer in
			' this wrapper.
			Static b_Result As Boolean = m__Topic.IsCentralTopic
			Return b_Result
		End Get
	End Property

	'	=========================================================
	'	*** Main topic ***
	'	=========================================================
	Friend ReadOnly Property IsMainTopic() As Boolean
		Get
			Static b_Result As Boolean = m__Topic.IsMainTopic
			Return b_Result
		End Get
	End Property

	'	=========================================================
	'	*** Floating topic ***
	'	=========================================================
	Friend ReadOnly Property IsFloatingTopic() As Boolean
		Get
			Static b_Result As Boolean = m__Topic.IsFloatingTopic
			Return b_Result
		End Get
	End Property

	'	=========================================================
	'	*** Callout topic ***
	'	=========================================================
	Friend ReadOnly Property IsCalloutTopic() As Boolean
		Get
			Static b_Result As Boolean = m__Topic.IsCalloutTopic
			Return b_Result
		End Get
	End Property

	'	=========================================================
	'	*** Summary topic ***
	'	=========================================================
	Friend ReadOnly Property IsSummaryTopic() As Boolean
		Get
			Static b_Result As Boolean = m__Topic.IsSummaryTopic
			Return b_Result
		End Get
	End Property


	'	=========================================================
	'	*** Topic level ***
	'	=========================================================
	Friend ReadOnly Property Level() As Integer
		Get
			' The outline depth is read once like the kind flags above; it is not recomputed if
			' the topic is moved.
			Static Result As Integer = m__Topic.Level
			Return Result
		End Get
	End Property

	'	=========================================================
	'	*** Topic text ***
	'	=========================================================
	Friend ReadOnly Property Text(ByVal b_Clean As Boolean, Optional ByVal e_StripMatch As AutoMarkers.enumAutoMarkerKeyword = AutoMarkers.enumAutoMarkerKeyword.amk_Undefined, Optional ByVal s_StripText As String = "") As String
		Get
			' s_Raw and s_Clean are cached on the first call, but unlike the other Static caches
			' they are updated whenever a strip succeeds, so later calls see the shortened text.
			' With a strip mode the property returns s_StripText as passed, not as found in the
			' topic, when it removed something, and "" when it did not. Without one, it returns
			' the text.
			Static s_Raw As String = m__Topic.Text
			' The clean form is derived once from the raw text. Each raw-mode strip re-derives it,
			' and each clean-mode strip copies it into s_Raw, so the two caches stay in step with
			' what was last written.
			Static s_Clean As String = Utilities.f_CleanTopicText(s_Raw)

			Select Case e_StripMatch

				Case AutoMarkers.enumAutoMarkerKeyword.amk_StartsWith
					' An empty keyword is treated as no match in every strip mode: nothing is
					' removed and "" is returned.
					If s_StripText.Length = 0 Then Return ""
					If b_Clean Then
						If s_Clean.StartsWith(s_StripText, StringComparison.CurrentCultureIgnoreCase) Then
							Dim b_EventsState As Boolean
							s_Clean = s_Clean.Substring(s_StripText.Length).TrimStart
							s_Raw = s_Clean
							' The write is bracketed by p_SuspendTopicEvents and
							' p_RestoreTopicEvents, which pass the prior state through
							' b_EventsState. Every branch that writes keeps this same pairing,
							' with the assignment to the topic text in between.
							Events.p_SuspendTopicEvents(b_EventsState)
							m__Topic.Text = s_Raw
							Events.p_RestoreTopicEvents(b_EventsState)
							Return s_StripText
						Else
							Return ""
						End If
					Else
						' Raw mode matches case-sensitively under the current culture against the
						' raw text, then rebuilds the clean text from what is left.
						If s_Raw.StartsWith(s_StripText, StringComparison.CurrentCulture) Then
							Dim b_EventsState As Boolean
							s_Raw = s_Raw.Substring(s_StripText.Length).TrimStart
							s_Clean = Utilities.f_CleanTopicText(s_Raw)
							Events.p_SuspendTopicEvents(b_EventsState)
							m__Topic.Text = s_Raw
							Events.p_RestoreTopicEvents(b_EventsState)
							Return s_StripText
						Else
							Return ""
						End If
					End If

				Case AutoMarkers.enumAutoMarkerKeyword.amk_Contains
					If s_StripText.Length = 0 Then Return ""
					Dim i_Pos As Integer
					If b_Clean Then
						i_Pos = s_Clean.IndexOf(s_StripText, StringComparison.CurrentCultureIgnoreCase)
						If i_Pos >= 0 Then
							Dim b_EventsState As Boolean
							s_Clean = s_Clean.Substring(0, i_Pos) & s_Clean.Substring(i_Pos + s_StripText.Length).TrimStart
							s_Raw = s_Clean
							Events.p_SuspendTopicEvents(b_EventsState)
							m__Topic.Text = s_Raw
							Events.p_RestoreTopicEvents(b_EventsState)
							Return s_StripText
						Else
							Return ""
						End If
					Else
						i_Pos = s_Raw.IndexOf(s_StripText, StringComparison.CurrentCulture)
						If i_Pos >= 0 Then
							Dim b_EventsState As Boolean
							s_Raw = s_Raw.Substring(0, i_Pos) & s_Raw.Substring(i_Pos + s_StripText.Length).TrimStart
							s_Clean = Utilities.f_CleanTopicText(s_Raw)
							Events.p_SuspendTopicEvents(b_EventsState)
							m__Topic.Text = s_Raw
							Events.p_RestoreTopicEvents(b_EventsState)
							Return s_StripText
						Else
							Return ""
						End If
					End If

				Case AutoMarkers.enumAutoMarkerKeyword.amk_EndsWith
					If s_StripText.Length = 0 Then Return ""
					If b_Clean Then
						If s_Clean.EndsWith(s_StripText, StringComparison.CurrentCultureIgnoreCase) Then
							Dim b_EventsState As Boolean
							s_Clean = s_Clean.Substring(0, s_Clean.Length - s_StripText.Length).TrimEnd
							s_Raw = s_Clean
							Events.p_SuspendTopicEvents(b_EventsState)
							m__Topic.Text = s_Raw
							Events.p_RestoreTopicEvents(b_EventsState)
							Return s_StripText
						Else
							Return ""
						End If
					Else
						' Raw suffix matching is case-sensitive and leaves the clean text to be
						' derived again from the shortened raw text.
						If s_Raw.EndsWith(s_StripText, StringComparison.CurrentCulture) Then
							Dim b_EventsState As Boolean
							s_Raw = s_Raw.Substring(0, s_Raw.Length - s_StripText.Length).TrimEnd
							s_Clean = Utilities.f_CleanTopicText(s_Raw)
							Events.p_SuspendTopicEvents(b_EventsState)
							m__Topic.Text = s_Raw
							Events.p_RestoreTopicEvents(b_EventsState)
							Return s_StripText
						Else
							Return ""
						End If
					End If

				Case AutoMarkers.enumAutoMarkerKeyword.amk_Is
					If s_StripText.Length = 0 Then Return ""
					If b_Clean Then
						If s_Clean.ToUpper = s_StripText.ToUpper Then
							Dim b_EventsState As Boolean
							s_Clean = ""
							s_Raw = s_Clean
							Events.p_SuspendTopicEvents(b_EventsState)
							m__Topic.Text = s_Raw
							Events.p_RestoreTopicEvents(b_EventsState)
							Return s_StripText
						Else
							Return ""
						End If
					Else
						' Raw mode needs an exact, case-sensitive whole-text match before it
						' empties the text.
						If s_Raw = s_StripText Then
							Dim b_EventsState As Boolean
							s_Raw = ""
							s_Clean = ""
							Events.p_SuspendTopicEvents(b_EventsState)
							m__Topic.Text = s_Raw
							Events.p_RestoreTopicEvents(b_EventsState)
							Return s_StripText
						Else
							Return ""
						End If
					End If

				' Any other mode, including the default amk_Undefined, strips nothing and returns
				' the cached text. s_StripText is ignored here.
				Case Else
					If b_Clean Then
						Return s_Clean
					Else
						Return s_Raw
					End If

			End Select

		End Get
	End Property

	'	=========================================================
	'	***  Topic text attributes ***
	'	=========================================================
	Friend ReadOnly Property FontBold() As Boolean
		Get
			' Cached on first read; the inherited-versus-explicit decision is made in f_FontBold.
			Static b_Result As Boolean = f_FontBold()
			Return b_Result
		End Get
	End Property
	Private Function f_FontBold() As Boolean
		Dim b_Result As Boolean = False

		' The bold flag is reported only when the topic sets it explicitly. When
		' IsAttributeAutomatic reports the attribute as inherited, the function returns False,
		' however the topic is displayed.
		If Not m__Topic.Font.IsAttributeAutomatic(1) Then
			Return m__Topic.Font.Bold
		End If

		Return b_Result
	End Function

	Friend ReadOnly Property FontItalic() As Boolean
		Get
			Static b_Result As Boolean = f_FontItalic()
			Return b_Result
		End Get
	End Property
	Private Function f_FontItalic() As Boolean
		Dim b_Result As Boolean = False

		' Same rule as f_FontBold: an inherited italic setting reads as False.
		If Not m__Topic.Font.IsAttributeAutomatic(2) Then
			Return m__Topic.Font.Italic
		End If

		Return b_Result
	End Function

	Friend ReadOnly Property FontUnderline() As Boolean
		Get
			Static b_Result As Boolean = f_FontUnderline()
			Return b_Result
		End Get
	End Property
	Private Function f_FontUnderline() As Boolean
		Dim b_Result As Boolean = False

		' Same rule for underline: the value is taken from the font only when the attribute is not
		' automatic.
		If Not m__Topic.Font.IsAttributeAutomatic(32) Then
			Return m__Topic.Font.Underline
		End If

		Return b_Result
	End Function

	Friend ReadOnly Property FontStrikethrough() As Boolean
		Get
			Static b_Result As Boolean = f_FontStrikethroughText()
			Return b_Result
		End Get
	End Property
	Private Function f_FontStrikethroughText() As Boolean
		Dim b_Result As Boolean = False

		' Same rule for strikethrough. The property and its helper differ in name, and both are
		' listed under FontStrikethrough in Dump.
		If Not m__Topic.Font.IsAttributeAutomatic(16) Then
			Return m__Topic.Font.Strikethrough
		End If

		Return b_Result
	End Function

	'	=========================================================
	'	*** Notes ***
	'	=========================================================
	Friend ReadOnly Property HasNotesText() As Boolean
		Get
			' Built on the cached NotesText, so both answers come from the same single read of the
			' notes.
			Static b_Result As Boolean = NotesText.Length > 0
			Return b_Result
		End Get
	End Property

	Friend ReadOnly Property NotesText() As String
		Get
			' The notes text is returned untrimmed, so whitespace-only notes make HasNotesText
			' True.
			Static s_Result As String = m__Topic.Notes.Text
			Return s_Result
		End Get
	End Property

	'	=========================================================
	'	*** Review comments ***
	'	=========================================================
	Friend ReadOnly Property HasReviewComments() As Boolean
		Get
			' True when the review comment collection has any entry; the count itself is not kept.
			Static b_Result As Boolean = m__Topic.ReviewComments.Count > 0
			Return b_Result
		End Get
	End Property

	'	=========================================================
	'	*** Topic label ***
	'	=========================================================
	Friend ReadOnly Property HasTopicLabel() As Boolean
		Get
			' Uses the trimmed label, so a label of only spaces counts as no label.
			Static b_Result As Boolean = TopicLabel.Length > 0
			Return b_Result
		End Get
	End Property

	Friend ReadOnly Property TopicLabel() As String
		Get
			' Trimmed once and cached, so TopicLabel and HasTopicLabel always agree within one
			' wrapper.
			Static s_Result As String = m__Topic.TopicLabel.Trim
			Return s_Result
		End Get
	End Property

	'	=========================================================
	'	*** Topic bookmark ***
	'	=========================================================
	Friend ReadOnly Property HasTopicBookmark() As Boolean
		Get
			' Read straight from the topic and cached, like HasImage and HasBoundary below.
			Static b_Result As Boolean = m__Topic.HasTopicBookmark
			Return b_Result
		End Get
	End Property

	'	=========================================================
	'	*** Has image ***
	'	=========================================================
	Friend ReadOnly Property HasImage() As Boolean
		Get
			Static b_Result As Boolean = m__Topic.HasImage
			Return b_Result
		End Get
	End Property

	'	=========================================================
	'	*** Has frame ***
	'	=========================================================
	Friend ReadOnly Property HasFrame() As Boolean
		Get
			' The decision is made in f_HasFrame and cached on the first read.
			Static b_Result As Boolean = f_HasFrame()
			Return b_Result
		End Get
	End Property

	'	=========================================================
	'	*** Has boundary ***
	'	=========================================================
	Friend ReadOnly Property HasBoundary() As Boolean
		Get
			Static b_Result As Boolean = m__Topic.HasBoundary
			Return b_Result
		End Get
	End Property

	Private Function f_HasFrame() As Boolean
		Dim b_Result As Boolean = False
		' A frame that is not valid counts as absent, and only a valid frame's Visible flag
		' decides the result.
		If m__Topic.Frame.IsValid Then b_Result = m__Topic.Frame.Visible
		Return b_Result
	End Function

	'	=========================================================
	'	*** Topic fill color ***
	'	=========================================================
	Friend ReadOnly Property HasFillColor() As Boolean
		Get
			' True only when the fill colour is set explicitly rather than automatic.
			Static b_Result As Boolean = Not m__Topic.FillColor.IsAutomatic
			Return b_Result
		End Get
	End Property

	Friend ReadOnly Property FillColorValue() As Integer
		Get
			' Read whether or not a fill colour is set, so pair it with HasFillColor when the
			' explicit colour matters.
			Static i_Result As Integer = m__Topic.FillColor.Value
			Return i_Result
		End Get
	End Property

	'	=========================================================
	'	*** Topic text color ***
	'	=========================================================
	Friend ReadOnly Property HasTextColor() As Boolean
		Get
			' Same explicit-versus-automatic test as HasFillColor, for the text colour.
			Static b_Result As Boolean = Not m__Topic.TextColor.IsAutomatic
			Return b_Result
		End Get
	End Property

	Friend ReadOnly Property TextColorValue() As Integer
		Get
			' Read regardless of HasTextColor, like FillColorValue.
			Static i_Result As Integer = m__Topic.TextColor.Value
			Return i_Result
		End Get
	End Property

	'	=========================================================
	'	*** Topic start & due dates ***
	'	=========================================================
	Friend ReadOnly Property HasDate() As Boolean
		Get
			Static b_Result As Boolean = f_HasDate()
			Return b_Result
		End Get
	End Property
	''' <summary>
	''' True when either date is present, while f_HasDates needs both. Neither depends on task
	''' status or on hidden completed tasks.
	''' </summary>
	Private Function f_HasDate() As Boolean
		If HasDueDate Then Return True
		Return HasStartDate
	End Function

	Friend ReadOnly Property HasDates() As Boolean
		Get
			Static b_Result As Boolean = f_HasDates()
			Return b_Result
		End Get
	End Property
	Private Function f_HasDates() As Boolean
		Dim b_Result As Boolean = False
		' Both dates are required: a due date alone or a start date alone gives False.
		If HasDueDate Then Return HasStartDate
		Return b_Result
	End Function

	Friend ReadOnly Property StartDateIsRW() As Boolean
		Get
			' The RW test lives in Utilities.f_TaskStartDateIsRW, and HasStartDate requires it.
			Static b_Result As Boolean = Utilities.f_TaskStartDateIsRW(m__Task)
			Return b_Result
		End Get
	End Property

	Friend ReadOnly Property HasStartDate() As Boolean
		Get
			' Uses And, not AndAlso, so both tests always run. A start date counts only if
			' o_Calendar.IsADate accepts it and the field passes the RW check.
			Static b_Result As Boolean = AutoMarkers.o_Calendar.IsADate(StartDate) And StartDateIsRW
			Return b_Result
		End Get
	End Property

	Friend ReadOnly Property StartDate() As Date
		Get
			' .Date drops the time of day, so every comparison below works in whole days.
			Static d_Result As Date = m__Task.StartDate.Date
			Return d_Result
		End Get
	End Property

	Friend ReadOnly Property HasOverdueTaskStartDate() As Boolean
		Get
			Static b_Result As Boolean = f_HasOverdueTaskStartDate()
			Return b_Result
		End Get
	End Property
	''' <summary>
	''' For an incomplete task with a due date, this asks whether the latest day on which its
	''' remaining work could still start and finish by the due date has passed. For a task without a
	''' due date, it asks whether an unstarted task's start date is past. The result is cached, so
	''' "today" is the day of the first read.
	''' </summary>
	Private Function f_HasOverdueTaskStartDate() As Boolean
		Dim b_Result As Boolean = False

		'	Check to see if this is a task which is both incomplete and has a due
		'	date.
		If IsIncompleteTask Then
			If HasDueDate Then
				Dim i_DaysRemaining As Integer = 0
				' The work length comes from the task duration in days when one is set. Otherwise
				' it is the inclusive start-to-due span, so start on the 1st and due on the 5th
				' gives 4 + 1 = 5. Otherwise it stays 0.
				If HasDuration Then
					i_DaysRemaining = DurationInDays
				Else
					If HasStartDate Then
						i_DaysRemaining = DueDate.Subtract(StartDate).Days + 1
					End If
				End If
				' The work length is scaled by the share still to do: days × remaining percent,
				' rounded, then divided by 100. Convert.ToInt32 rounds any half to even. Example:
				' 5 days at 40% done gives 5 × 60 = 300 / 100 = 3, and 5 days at 50% done gives
				' 250 / 100 = 2.5, which becomes 2.
				i_DaysRemaining = Convert.ToInt32(Math.Round(New Decimal(i_DaysRemaining * PercentCompleteRemaining)) / 100)

				'	Return a True result if the latest date on which the remaining
				'	duration can still be completed by the due date has passed.
				b_Result = (f_StartDateEarliestToday() > DueDate.AddDays(1 - i_DaysRemaining).Date)

			Else
				' The cutoff just below is due date + 1 − days remaining, compared with the later
				' of today and the start date. Due on the 5th with 3 days left gives a cutoff of
				' the 3rd, so a check on the 4th flags the task. With 0 days left the cutoff is
				' the day after the due date. This start-only branch is reached when no usable due
				' date exists.
				If HasStartDate Then
					'	Always flag incomplete start-only tasks once they are
					'	overdue.
					If IsUnstartedTask Then
						'	May be a task which has a start date but not a due date.
						'	In this case, return False if the task's start date is
						'	either today or in the future, in which case it is
						'	performing to schedule.
						b_Result = AutoMarkers.o_Calendar.IsPast(StartDate)
					End If
				End If
			End If

		End If

		Return b_Result

	End Function
	Private Function f_StartDateEarliestToday() As Date
		' Returns the later of o_Calendar.Today and a usable start date, so a start date in the
		' future moves the compared day forward.
		Dim d_Result As Date = AutoMarkers.o_Calendar.Today
		If HasStartDate Then
			If (StartDate > AutoMarkers.o_Calendar.Today) Then d_Result = StartDate
		End If
		Return d_Result
	End Function

	Friend ReadOnly Property DueDateIsRW() As Boolean
		Get
			' Same RW pattern as StartDateIsRW, through Utilities.f_TaskDueDateIsRW.
			Static b_Result As Boolean = Utilities.f_TaskDueDateIsRW(m__Task)
			Return b_Result
		End Get
	End Property

	'	========================
	'	***  Task due date   ***
	'	========================
	Friend ReadOnly Property HasDueDate() As Boolean
		Get
			' Uses And, so both the calendar test and the RW test always run, as in HasStartDate.
			Static b_Result As Boolean = AutoMarkers.o_Calendar.IsADate(DueDate) And DueDateIsRW
			Return b_Result
		End Get
	End Property

	Friend ReadOnly Property DueDate() As Date
		Get
			' Truncated to the date, so the overdue tests compare whole days.
			Static d_Result As Date = m__Task.DueDate.Date
			Return d_Result
		End Get
	End Property

	Friend ReadOnly Property HasOverdueTaskDueDate() As Boolean
		Get
			Static b_Result As Boolean = f_HasOverdueTaskDueDate()
			Return b_Result
		End Get
	End Property
	''' <summary>
	''' Goes through HasTaskDueDate rather than HasDueDate, so a completed task hidden by
	''' b__HideCompletedTasks, or a topic that is not a task, is never reported overdue here.
	''' </summary>
	Private Function f_HasOverdueTaskDueDate() As Boolean
		Dim b_Result As Boolean = False

		'	Check to see if this is a task which is both incomplete and has a due
		'	date.
		If IsIncompleteTask AndAlso HasTaskDueDate Then
			Return AutoMarkers.o_Calendar.IsPast(DueDate)
		End If

		Return b_Result

	End Function

	'	==================================================================
	'	*** Part Task ***
	'	==================================================================
	Friend ReadOnly Property IsPartTask() As Boolean
		Get
			Static b_Result As Boolean = f_IsPartTask()
			Return b_Result
		End Get
	End Property
	''' <summary>
	''' A part task fails the IsATask test, is not itself the percentage, priority or resource
	''' marker legend, and still has a non-empty task object. Each check returns False early.
	''' </summary>
	Private Function f_IsPartTask() As Boolean
		If IsATask Then Return False
		If IsMarkerLegendByType(MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPercentage) Then Return False
		If IsMarkerLegendByType(MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPriority) Then Return False
		If IsMarkerLegendByType(MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeResource) Then Return False
		Return Not m__Task.IsEmpty
	End Function

	'	==================================================================
	'	*** A task ***
	'	==================================================================
	Friend ReadOnly Property IsATask() As Boolean
		Get
			' A topic counts as a task when its percent complete is zero or more and passes the RW
			' check, unless the topic is the legend for percentage markers. And evaluates both
			' sides.
			Static b_Result As Boolean = HasPercentComplete And Not IsMarkerLegendByType(MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPercentage)
			Return b_Result
		End Get
	End Property

	'	==================================================================
	'	*** Unstarted task ***
	'	==================================================================
	Friend ReadOnly Property IsUnstartedTask() As Boolean
		Get
			'	Return True if PercentComplete = 0 except in the case of a part task,
			'	for which it is appropriate to return False.
			Static b_Result As Boolean = IsATask And PercentComplete <= 0
			Return b_Result
		End Get
	End Property

	'	==================================================================
	'	*** Started task ***
	'	==================================================================
	Friend ReadOnly Property IsStartedTask() As Boolean
		Get
			'	Return True if 0 < PercentComplete < 100 & not a part task - return
			'	False in this case.
			Static b_Result As Boolean = IsATask And PercentComplete > 0 And PercentComplete < 100
			Return b_Result
		End Get
	End Property

	'	==================================================================
	'	*** Incomplete task ***
	'	==================================================================
	Friend ReadOnly Property IsIncompleteTask() As Boolean
		Get
			'	Return True if PercentComplete < 100 & not a part task.
			Static b_Result As Boolean = IsATask And PercentComplete < 100
			' IsCompleteTask and IsIncompleteTask exclude each other, and both are False for a
			' topic that is not a task.
			Return b_Result
		End Get
	End Property

	'	==================================================================
	'	*** Completed task ***
	'	==================================================================
	Friend ReadOnly Property IsCompleteTask() As Boolean
		Get
			'	Return True if PercentComplete = 100.
			Static b_Result As Boolean = (IsATask And PercentComplete = 100)
			Return b_Result
		End Get
	End Property

	'	=========================================================
	'	***		Task finish date or hide completed tasks	***
	'	=========================================================
	Friend ReadOnly Property TaskFinishNotHidden() As Boolean
		Get
			Static Result As Boolean = f_TaskFinishNotHidden()
			Return Result
		End Get
	End Property
	''' <summary>
	''' True for every task unless b__HideCompletedTasks is set and the task is complete. A topic
	''' that is not a task always gives False. Every Task-prefixed Has/No pair below starts from
	''' this gate, so for such topics both members of a pair are False rather than opposites.
	''' </summary>
	Private Function f_TaskFinishNotHidden() As Boolean
		Dim b_Result As Boolean = False
		If IsATask Then
			b_Result = True
			If b__HideCompletedTasks Then Return Not IsCompleteTask
			'	Reaching this point means that completed tasks aren't being
			'	hidden.
		End If
		Return b_Result
	End Function

	'	=========================================================
	'	***		Task start date or hide completed tasks	***
	'	=========================================================
	Friend ReadOnly Property HasTaskStartDate() As Boolean
		Get
			Static Result As Boolean = f_HasTaskStartDate()
			Return Result
		End Get
	End Property
	Private Function f_HasTaskStartDate() As Boolean
		Dim b_Result As Boolean = False
		' Passes HasStartDate through only for tasks that are shown.
		If TaskFinishNotHidden Then Return HasStartDate
		Return b_Result
	End Function

	Friend ReadOnly Property NoTaskStartDate() As Boolean
		Get
			Static b_Result As Boolean = f_NoTaskStartDate()
			Return b_Result
		End Get
	End Property
	Private Function f_NoTaskStartDate() As Boolean
		' This is not simply Not HasTaskStartDate: both return False when the gate fails.
		If Not TaskFinishNotHidden Then Return False
		Return Not HasStartDate
	End Function

	'	=========================================================
	'	***		Task due date or hide completed tasks	***
	'	=========================================================
	Friend ReadOnly Property HasTaskDueDate() As Boolean
		Get
			Static Result As Boolean = f_HasTaskDueDate()
			Return Result
		End Get
	End Property
	Private Function f_HasTaskDueDate() As Boolean
		Dim b_Result As Boolean = False
		' Passes HasDueDate through only for tasks that are shown.
		If TaskFinishNotHidden Then Return HasDueDate
		Return b_Result
	End Function

	Friend ReadOnly Property NoTaskDueDate() As Boolean
		Get
			Static b_Result As Boolean = f_NoTaskDueDate()
			Return b_Result
		End Get
	End Property
	Private Function f_NoTaskDueDate() As Boolean
		' As with the start date, this and HasTaskDueDate can both be False.
		If Not TaskFinishNotHidden Then Return False
		Return Not HasDueDate
	End Function

	Friend ReadOnly Property HasTaskDate() As Boolean
		Get
			Static b_Result As Boolean = f_HasTaskDate()
			Return b_Result
		End Get
	End Property
	Private Function f_HasTaskDate() As Boolean
		' Either date is enough. Example: a shown task with only a due date gives HasTaskDate True
		' and NoTaskDate True, while HasTaskDates and NoTaskDates are both False.
		If HasTaskStartDate Then Return True
		Return HasTaskDueDate
	End Function

	Friend ReadOnly Property NoTaskDate() As Boolean
		Get
			Static Result As Boolean = f_NoTaskDate()
			Return Result
		End Get
	End Property
	Private Function f_NoTaskDate() As Boolean
		' True when either date is missing on a shown task.
		If NoTaskStartDate Then Return True
		Return NoTaskDueDate
	End Function

	Friend ReadOnly Property HasTaskDates() As Boolean
		Get
			Static b_Result As Boolean = f_HasTaskDates()
			Return b_Result
		End Get
	End Property
	Private Function f_HasTaskDates() As Boolean
		Dim b_Result As Boolean = False
		' True only when both dates are present on a shown task.
		If HasTaskStartDate Then Return HasTaskDueDate
		Return b_Result
	End Function

	Friend ReadOnly Property NoTaskDates() As Boolean
		Get
			Static b_Result As Boolean = f_NoTaskDates()
			Return b_Result
		End Get
	End Property
	Private Function f_NoTaskDates() As Boolean
		' True only when both dates are missing on a shown task.
		If Not NoTaskStartDate Then Return False
		Return NoTaskDueDate
	End Function

	'	=========================================================
	'	*** Task percent complete ***
	'	=========================================================

	Friend ReadOnly Property PercentCompleteIsRW() As Boolean
		Get
			' The RW check lives in Utilities.f_TaskCompleteIsRW. HasPercentComplete, and through
			' it IsATask, depend on it.
			Static Result As Boolean = Utilities.f_TaskCompleteIsRW(m__Task)
			Return Result
		End Get
	End Property

	Friend ReadOnly Property HasPercentComplete() As Boolean
		Get
			' A negative Complete value gives False here, which is what keeps a topic from
			' counting as a task.
			Static Result As Boolean = PercentComplete >= 0 And PercentCompleteIsRW
			Return Result
		End Get
	End Property

	Friend ReadOnly Property PercentComplete() As Integer
		Get
			' The raw task value, cached. Negative values pass through unchanged, and
			' f_PercentCompleteRemaining treats them as 0.
			Static Result As Integer = m__Task.Complete
			Return Result
		End Get
	End Property

	'	============================================
	'	*** Percent complete remaining (scalar)  ***
	'	============================================
	Friend ReadOnly Property PercentCompleteRemaining() As Integer
		Get
			Static Result As Integer = f_PercentCompleteRemaining()
			Return Result
		End Get
	End Property
	''' <summary>
	''' A negative value counts as nothing done, so 100 remains, while 30 complete gives 70. This
	''' feeds the day scaling in f_HasOverdueTaskStartDate.
	''' </summary>
	Private Function f_PercentCompleteRemaining() As Integer
		If PercentComplete < 0 Then
			Return 100
		Else
			Return 100 - PercentComplete
		End If
	End Function

	'	=========================================================
	'	*** Task priority ***
	'	=========================================================

	Friend ReadOnly Property PriorityIsRW() As Boolean
		Get
			' Unlike the other RW checks this one is not cached and calls
			' Utilities.f_TaskPriorityIsRW on every read.
			Dim b_Result As Boolean = Utilities.f_TaskPriorityIsRW(m__Task)
			Return b_Result
		End Get
	End Property

	'	Returns the task priority of the topic, zero if none is assigned.
	Friend ReadOnly Property Priority() As MindManager.Interop.MmTaskPriority
		Get
			' Cached once, even though PriorityIsRW is re-evaluated on each read.
			Static Result As MindManager.Interop.MmTaskPriority = m__Task.Priority
			Return Result
		End Get
	End Property

	Friend ReadOnly Property HasPriority() As Boolean
		Get
			' A priority counts only when it is not mmTaskPriorityNone and the field passes the RW
			' check.
			Static b_Result As Boolean = Not (Priority = MindManager.Interop.MmTaskPriority.mmTaskPriorityNone) And PriorityIsRW
			Return b_Result
		End Get
	End Property

	Friend ReadOnly Property HasTaskPriority() As Boolean
		Get
			Static Result As Boolean = f_HasTaskPriority()
			Return Result
		End Get
	End Property
	Private Function f_HasTaskPriority() As Boolean
		Dim b_Result As Boolean = False
		' A topic that is itself the priority marker legend is excluded, as is any hidden or
		' non-task topic. f_NoTaskPriority uses the same gate, so both can be False.
		If TaskFinishNotHidden AndAlso Not IsMarkerLegendByType(MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPriority) Then
			b_Result = HasPriority
		End If
		Return b_Result
	End Function

	Friend ReadOnly Property NoTaskPriority() As Boolean
		Get
			Static Result As Boolean = f_NoTaskPriority()
			Return Result
		End Get
	End Property
	Private Function f_NoTaskPriority() As Boolean
		Dim b_Result As Boolean = False
		' Same gate as f_HasTaskPriority, so this is the complement of HasPriority only for topics
		' that pass it.
		If TaskFinishNotHidden AndAlso Not IsMarkerLegendByType(MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPriority) Then
			b_Result = Not HasPriority
		End If
		Return b_Result
	End Function

	'	=========================================================
	'	*** Task resources ***
	'	=========================================================

	Friend ReadOnly Property ResourcesIsRW() As Boolean
		Get
			' Cached on first read, unlike PriorityIsRW.
			Static b_Result As Boolean = Utilities.f_TaskResourcesIsRW(m__Task)
			Return b_Result
		End Get
	End Property

	Friend ReadOnly Property Resources() As String
		Get
			' Trimmed once, so a resource string of only spaces counts as empty.
			Static s_Result As String = m__Task.Resources.Trim
			Return s_Result
		End Get
	End Property

	Friend ReadOnly Property HasResources() As Boolean
		Get
			' Uses And, so the RW check runs even when the resource string is empty.
			Static b_Result As Boolean = Resources.Length > 0 And ResourcesIsRW
			Return b_Result
		End Get
	End Property

	Friend ReadOnly Property TaskResources() As String
		Get
			Static Result As String = f_TaskResources()
			Return Result
		End Get
	End Property
	Private Function f_TaskResources() As String
		Dim s_Result As String = ""
		' Returns the resource string only when HasTaskResources holds, and otherwise "", never
		' Nothing.
		If HasTaskResources Then s_Result = Resources
		Return s_Result
	End Function

	Friend ReadOnly Property HasTaskResources() As Boolean
		Get
			Static Result As Boolean = f_HasTaskResources()
			Return Result
		End Get
	End Property
	Private Function f_HasTaskResources() As Boolean
		Dim b_Result As Boolean = False
		' Excludes the resource marker legend topic and any hidden or non-task topic, in the same
		' way as the priority gate.
		If TaskFinishNotHidden AndAlso Not IsMarkerLegendByType(MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeResource) Then
			b_Result = HasResources
		End If
		Return b_Result
	End Function

	Friend ReadOnly Property NoTaskResources() As Boolean
		Get
			Static Result As Boolean = f_NoTaskResources()
			Return Result
		End Get
	End Property
	Private Function f_NoTaskResources() As Boolean
		Dim b_Result As Boolean = False
		' Same gate as f_HasTaskResources, so both can be False for a topic that fails it.
		If TaskFinishNotHidden AndAlso Not IsMarkerLegendByType(MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeResource) Then
			b_Result = Not HasResources
		End If
		Return b_Result
	End Function

	'	==========================================================================
	'	***  Has categories ***
	'	==========================================================================
	Friend ReadOnly Property HasCategories() As Boolean
		Get
			' Uses the trimmed Categories text, with no RW check and no task gate.
			Static b_Result As Boolean = Categories.Length > 0
			Return b_Result
		End Get
	End Property

	Friend ReadOnly Property Categories() As String
		Get
			' Trimmed once and cached.
			Static s_Result As String = m__Task.Categories.Trim
			Return s_Result
		End Get
	End Property

	'	==========================================================================
	'	***  Task duration ***
	'	==========================================================================

	Friend ReadOnly Property DurationIsRW() As Boolean
		Get
			' The RW check is done by Utilities.f_TaskDurationIsRW. HasDuration requires it, and
			' through HasDuration so do the overdue test and the Task duration pair.
			Static b_Result As Boolean = Utilities.f_TaskDurationIsRW(m__Task)
			Return b_Result
		End Get
	End Property

	Friend ReadOnly Property HasDuration() As Boolean
		Get
			' The test uses the hour figure, so a zero or negative duration counts as none
			' whatever DurationUnit is.
			Static Result As Boolean = (DurationInHours > 0 And DurationIsRW)
			Return Result
		End Get
	End Property

	Friend ReadOnly Property DurationUnit() As MindManager.Interop.MmDurationUnit
		Get
			' The unit the task stores its duration in; the In* properties below each ask the task
			' for a fixed unit instead.
			Static Result As MindManager.Interop.MmDurationUnit = m__Task.DurationUnit
			Return Result
		End Get
	End Property

	Friend ReadOnly Property DurationInHours() As Integer
		Get
			' GetDuration converts to the requested unit and returns an Integer here. Days, weeks
			' and months below follow the same pattern.
			Static i_Result As Integer = m__Task.GetDuration(MindManager.Interop.MmDurationUnit.mmDurationUnitHour)
			Return i_Result
		End Get
	End Property

	Friend ReadOnly Property DurationInDays() As Integer
		Get
			Static i_Result As Integer = m__Task.GetDuration(MindManager.Interop.MmDurationUnit.mmDurationUnitDay)
			Return i_Result
		End Get
	End Property

	Friend ReadOnly Property DurationInWeeks() As Integer
		Get
			Static i_Result As Integer = m__Task.GetDuration(MindManager.Interop.MmDurationUnit.mmDurationUnitWeek)
			Return i_Result
		End Get
	End Property

	Friend ReadOnly Property DurationInMonths() As Integer
		Get
			Static Result As Integer = m__Task.GetDuration(MindManager.Interop.MmDurationUnit.mmDurationUnitMonth)
			Return Result
		End Get
	End Property

	Friend ReadOnly Property HasTaskDuration() As Boolean
		Get
			Static b_Result As Boolean = f_HasTaskDuration()
			Return b_Result
		End Get
	End Property
	Private Function f_HasTaskDuration() As Boolean
		Dim b_Result As Boolean = False
		' Both this and f_NoTaskDuration give False for a topic that fails the TaskFinishNotHidden
		' gate.
		If TaskFinishNotHidden Then b_Result = HasDuration
		Return b_Result
	End Function

	Friend ReadOnly Property NoTaskDuration() As Boolean
		Get
			Static Result As Boolean = f_NoTaskDuration()
			Return Result
		End Get
	End Property
	Private Function f_NoTaskDuration() As Boolean
		Dim b_Result As Boolean = False
		If TaskFinishNotHidden Then b_Result = Not HasDuration
		Return b_Result
	End Function

	'	==================================================================
	'	*** Relationships ***
	'	==================================================================
	Friend ReadOnly Property HasRelationships() As Boolean
		Get
			' Counts the relationship collection obtained with False and caches whether it has any
			' entry.
			Static b_Result As Boolean = m__Topic.Relationships(False).Count > 0
			Return b_Result
		End Get
	End Property

	'	==================================================================
	'	*** Hyperlink ***
	'	==================================================================

	Friend ReadOnly Property HasHyperlink() As Boolean
		Get
			Static b_Result As Boolean = m__Topic.HasHyperlink
			Return b_Result
		End Get
	End Property

	Friend ReadOnly Property HyperlinkAddress() As String
		Get
			Static s_Result As String = f_HyperlinkAddress()
			Return s_Result
		End Get
	End Property
	Private Function f_HyperlinkAddress() As String
		' Trimmed, and "" when the topic has no hyperlink, so the path tests below never see
		' Nothing.
		If HasHyperlink Then Return m__Topic.Hyperlink.Address.Trim
		Return ""
	End Function

	Friend ReadOnly Property HyperlinkIsFileOrFolder() As Boolean
		Get
			Static b_Result As Boolean = f_HyperlinkIsFileOrFolder()
			Return b_Result
		End Get
	End Property
	Private Function f_HyperlinkIsFileOrFolder() As Boolean
		Dim b_Result As Boolean = False
		' A non-empty address counts as a file or folder unless it starts, ignoring case, with one
		' of Utilities.s_NonFilePrefixes. The first matching prefix ends the search.
		If HyperlinkAddress.Length > 0 Then
			b_Result = True
			For Each s_Prefix As String In Utilities.s_NonFilePrefixes
				If HyperlinkAddress.StartsWith(s_Prefix, StringComparison.CurrentCultureIgnoreCase) Then
					b_Result = False
					Exit For
				End If
			Next
		End If
		Return b_Result
	End Function

	Friend ReadOnly Property HyperlinkIsFile() As Boolean
		Get
			Static b_Result As Boolean = f_HyperlinkIsFile()
			Return b_Result
		End Get
	End Property
	Private Function f_HyperlinkIsFile() As Boolean
		Dim b_Result As Boolean = False
		' A file is any file-or-folder address that is not a folder, so an address such as
		' "...\Reports\a.xlsx" counts as a file.
		If HyperlinkIsFileOrFolder Then
			'	Is the hyperlink address a file path?
			b_Result = Not HyperlinkIsFolder
		End If
		Return b_Result
	End Function

	Friend ReadOnly Property HyperlinkIsFolder() As Boolean
		Get
			Static b_Result As Boolean = f_HyperlinkIsFolder()
			Return b_Result
		End Get
	End Property
	Private Function f_HyperlinkIsFolder() As Boolean
		Dim b_Result As Boolean = False
		' Folder links are recognised only by a trailing backslash, so "...\Reports\" is a folder
		' while "...\Reports" would count as a file.
		If HyperlinkIsFileOrFolder Then
			'	Is the topic hyperlink a folder link?
			b_Result = HyperlinkAddress.EndsWith("\")
		End If
		Return b_Result
	End Function

	'	=========================================================
	'	*** Attachments ***
	'	=========================================================
	Friend ReadOnly Property HasAttachments() As Boolean
		Get
			' Cached check that the attachments collection is not empty.
			Static b_Result As Boolean = m__Topic.Attachments.Count > 0
			Return b_Result
		End Get
	End Property

	'	=========================================================
	'	*** XMacro ***
	'	=========================================================
	Friend ReadOnly Property HasXMacro() As Boolean
		Get
			Static b_Result As Boolean = f_HasXMacro()
			Return b_Result
		End Get
	End Property

	Friend ReadOnly Property HasControlStrip() As Boolean
		Get
			' Decided by Utilities.f_HasControlStripType and cached.
			Static b_Result As Boolean = Utilities.f_HasControlStripType(m__Topic)
			Return b_Result
		End Get
	End Property

	Private Function f_HasXMacro() As Boolean
		Dim b_Result As Boolean = False
		Try
			' Needs the macro attribute namespace, a MacroSource attribute in it, and a non-empty
			' value. Any exception raised by these calls makes the result False.
			If m__Topic.HasAttributesNamespace("http://www.x-macros.com/x-macros/") AndAlso m__Topic.Attributes("http://www.x-macros.com/x-macros/").HasAttribute("MacroSource") Then
				b_Result = m__Topic.Attributes("http://www.x-macros.com/x-macros/").GetAttributeValue("MacroSource").ToString.Length > 0
			End If
		Catch ex As Exception
			b_Result = False
		End Try
		Return b_Result
	End Function

	'	=========================================================
	'	***	Business topic type	 ***
	'	=========================================================
	Friend ReadOnly Property IsBusinessTopic() As Boolean
		Get
			' A topic counts as a business topic when its business type URI is not empty.
			Static b_Result As Boolean = (m__Topic.BusinessTopic.BusinessTypeUri.Length > 0)
			Return b_Result
		End Get
	End Property

#Region "*** IsGroupLegend * IsMarkerLegendByType ***"
	'	==================================================================
	'	*** IsGroupLegend ***
	'	==================================================================
	Friend ReadOnly Property IsGroupLegend() As Boolean
		Get
			' Asks the active legends in Utilities whether this topic is a group legend, and
			' caches the answer.
			Static b_Result As Boolean = Utilities.o_ActiveLegends.IsGroupLegend(m__Topic)
			Return b_Result
		End Get
	End Property

	'	==================================================================
	'	*** IsMarkerLegendByType ***
	'	==================================================================
	Friend ReadOnly Property IsMarkerLegendByType(ByVal e_GroupType As MindManager.Interop.MmMapMarkerGroupType) As Boolean
		Get
			' The topic's legend type string is fetched once and cached whatever the argument.
			' Each call then compares it with the numeric value of e_GroupType written as decimal
			' text, so a group type whose value is 3 matches only "3". The same cache serves every
			' group type tested by f_IsPartTask, IsATask and the Task gates.
			Static s_LegendType As String = Utilities.o_ActiveLegends.MarkerLegendTypeAsString(m__Topic)
			Return s_LegendType = CInt(e_GroupType).ToString
		End Get
	End Property

#End Region

	'	*****************************************************
	'	*** Get MM topic & task details in folder format. ***
	'	*****************************************************
	Friend Function Dump() As String
		' Reads nearly every property in turn, so one call fills their Static caches with the
		' topic's current state, and later reads return those values. Text(True) is used with no
		' strip mode, so Dump never changes the topic text.
		Dim s_Result As String = Commons.f_Format("Topic Wrapper dump for topic <%1%>%n%", Text(True))
		s_Result &= Commons.f_Format("clsTopicWrapper.Categories = <%1%>%n%", Categories.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.DueDate = <%1%>%n%", DueDate.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.DueDateIsRW = <%1%>%n%", DueDateIsRW.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.DurationInDays = <%1%>%n%", DurationInDays.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.DurationInHours = <%1%>%n%", DurationInHours.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.DurationInMonths = <%1%>%n%", DurationInMonths.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.DurationInWeeks = <%1%>%n%", DurationInWeeks.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.DueDateIsRW = <%1%>%n%", DueDateIsRW.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.DurationUnit = <%1%>%n%", DurationUnit.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.FillColorValue = <%1%>%n%", FillColorValue.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.FontBold = <%1%>%n%", FontBold.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.FontItalic = <%1%>%n%", FontItalic.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.FontStrikethrough = <%1%>%n%", FontStrikethrough.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.FontUnderline = <%1%>%n%", FontUnderline.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasAttachments = <%1%>%n%", HasAttachments.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasBoundary = <%1%>%n%", HasBoundary.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasCategories = <%1%>%n%", HasCategories.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasDate = <%1%>%n%", HasDate.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasDates = <%1%>%n%", HasDates.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasDueDate = <%1%>%n%", HasDueDate.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasDuration = <%1%>%n%", HasDuration.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasFillColor = <%1%>%n%", HasFillColor.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasFrame = <%1%>%n%", HasFrame.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasHyperlink = <%1%>%n%", HasHyperlink.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasIcons = <%1%>%n%", HasIcons.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasImage = <%1%>%n%", HasImage.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasNotesText = <%1%>%n%", HasNotesText.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasOverdueTaskDueDate = <%1%>%n%", HasOverdueTaskDueDate.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasOverdueTaskStartDate = <%1%>%n%", HasOverdueTaskStartDate.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasPercentComplete = <%1%>%n%", HasPercentComplete.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasPriority = <%1%>%n%", HasPriority.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasRelationships = <%1%>%n%", HasRelationships.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasResources = <%1%>%n%", HasResources.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasReviewComments = <%1%>%n%", HasReviewComments.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasStartDate = <%1%>%n%", HasStartDate.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasTextColor = <%1%>%n%", HasTextColor.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasTopicBookmark = <%1%>%n%", HasTopicBookmark.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasTopicLabel = <%1%>%n%", HasTopicLabel.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HasXMacro = <%1%>%n%", HasXMacro.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HyperlinkAddress = <%1%>%n%", HyperlinkAddress.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HyperlinkIsFile = <%1%>%n%", HyperlinkIsFile.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HyperlinkIsFileOrFolder = <%1%>%n%", HyperlinkIsFileOrFolder.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.HyperlinkIsFolder = <%1%>%n%", HyperlinkIsFolder.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.IsBusinessTopic = <%1%>%n%", IsBusinessTopic.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.IsCalloutTopic = <%1%>%n%", IsCalloutTopic.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.IsCentralTopic = <%1%>%n%", IsCentralTopic.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.IsCompleteTask = <%1%>%n%", IsCompleteTask.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.IsFloatingTopic = <%1%>%n%", IsFloatingTopic.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.IsGroupLegend = <%1%>%n%", IsGroupLegend.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.IsIncompleteTask = <%1%>%n%", IsIncompleteTask.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.IsMainTopic = <%1%>%n%", IsMainTopic.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.IsMarkerLegendByType(mmMapMarkerGroupTypeCategory) = <%1%>%n%", IsMarkerLegendByType(MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel).ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.IsMarkerLegendByType(mmMapMarkerGroupTypeFillColor) = <%1%>%n%", IsMarkerLegendByType(MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor).ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.IsMarkerLegendByType(mmMapMarkerGroupTypeIcon) = <%1%>%n%", IsMarkerLegendByType(MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon).ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.IsMarkerLegendByType(mmMapMarkerGroupTypePercentageComplete) = <%1%>%n%", IsMarkerLegendByType(MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPercentage).ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.IsMarkerLegendByType(mmMapMarkerGroupTypePriority) = <%1%>%n%", IsMarkerLegendByType(MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPriority).ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.IsMarkerLegendByType(mmMapMarkerGroupTypeResource) = <%1%>%n%", IsMarkerLegendByType(MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeResource).ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.IsMarkerLegendByType(mmMapMarkerGroupTypeSingleIcon) = <%1%>%n%", IsMarkerLegendByType(MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon).ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.IsMarkerLegendByType(mmMapMarkerGroupTypeSingleTextLabel) = <%1%>%n%", IsMarkerLegendByType(MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTag).ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.IsMarkerLegendByType(mmMapMarkerGroupTypeTextColor) = <%1%>%n%", IsMarkerLegendByType(MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeFontColor).ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.IsMarkerLegendByType(mmMapMarkerGroupTypeTextLabel) = <%1%>%n%", IsMarkerLegendByType(MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel).ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.IsPartTask = <%1%>%n%", IsPartTask.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.IsStartedTask = <%1%>%n%", IsStartedTask.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.IsSummaryTopic = <%1%>%n%", IsSummaryTopic.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.IsATask = <%1%>%n%", IsATask.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.IsUnstartedTask = <%1%>%n%", IsUnstartedTask.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.NoTaskDate = <%1%>%n%", NoTaskDate.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.NoTaskDates = <%1%>%n%", NoTaskDates.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.NoTaskDueDate = <%1%>%n%", NoTaskDueDate.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.NoTaskDuration = <%1%>%n%", NoTaskDuration.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.NoTaskPriority = <%1%>%n%", NoTaskPriority.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.NoTaskDate = <%1%>%n%", NoTaskDate.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.NoTaskResources = <%1%>%n%", NoTaskResources.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.NoTaskStartDate = <%1%>%n%", NoTaskStartDate.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.NotesText = <%1%>%n%", NotesText.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.PercentComplete = <%1%>%n%", PercentComplete.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.PercentCompleteIsRW = <%1%>%n%", PercentCompleteIsRW.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.PercentCompleteRemaining = <%1%>%n%", PercentCompleteRemaining.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.Priority = <%1%>%n%", Priority.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.PriorityIsRW = <%1%>%n%", PriorityIsRW.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.Resources = <%1%>%n%", Resources.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.ResourcesIsRW = <%1%>%n%", ResourcesIsRW.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.StartDate = <%1%>%n%", StartDate.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.StartDateIsRW = <%1%>%n%", StartDateIsRW.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.TaskFinishNotHidden = <%1%>%n%", TaskFinishNotHidden.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.TaskResources = <%1%>%n%", TaskResources.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.Text = <%1%>%n%", Text(True).ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.TextColorValue = <%1%>%n%", TextColorValue.ToString)
		s_Result &= Commons.f_Format("clsTopicWrapper.TopicLabel = <%1%>%n%", TopicLabel.ToString)
		Return s_Result
	End Function

	''' <summary>
	''' Set once in New and read only by f_TaskFinishNotHidden. Through that gate it decides whether
	''' completed tasks drop out of every Task-prefixed property.
	''' </summary>
	Private b__HideCompletedTasks As Boolean

End Class

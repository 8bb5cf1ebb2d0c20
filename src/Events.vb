Imports Mindjet.MindManager.Interop
Imports PowerMarkersMM9.Utilities

''' <summary>
''' Routes MindManager host events to o_Maps and the panes. Every handler except selection change
''' first claims the single e_ActiveEventHandler slot, so only one runs at a time. An event that
''' arrives while the slot is held is traced as blocked and dropped, not queued.
''' </summary>
Module Events

    ''' <summary>
    ''' Kind of change passed to a map's NotifyTopicChange or NotifyObjectChange.
    ''' </summary>
    Friend Enum enumTopicChangeNotifications
        tce_Added
        tce_Deleted
        tce_BeforeModified
        tce_AfterModified
    End Enum

    ''' <summary>
    ''' Names the handler that holds the slot; aeh_None means the slot is free. The name also
    ''' appears in "blocked by" trace lines.
    ''' </summary>
    Friend Enum enumActiveEventHandlers
        aeh_None
        aeh_Idle
        aeh_DocActivated
        aeh_DocClosing
        aeh_ObjectAdded
        aeh_ObjectDeleted
        aeh_BeforeObjectModified
        aeh_AfterObjectModified
    End Enum

    ''' <summary>
    ''' Read as seconds and multiplied by 10,000,000 ticks per second, so 12 gives 120,000,000
    ''' ticks.
    ''' </summary>
    Private Const J_SplashHold As Long = 12 '12 seconds

    Private WithEvents m_EventIdle As [Event]
    Private WithEvents m_EventDocActivated As [Event]
    Private WithEvents m_EventDocClosing As [Event]
    ''' <summary>
    ''' No f_Enable... function touches this event, so it stays on through every suspend and through
    ''' p_EnableAllEvents(False). Only p_DestroyEvents turns it off.
    ''' </summary>
    Private WithEvents m_EventSelectionChanged As [Event]
    Private WithEvents m_EventBeforeObjectModified As [Event]
    Private WithEvents m_EventAfterObjectModified As [Event]
    Private WithEvents m_EventObjectAdded As [Event]
    Private WithEvents m_EventObjectDeleted As [Event]

    ''' <summary>
    ''' Holds external documents whose activation waits until they finish loading.
    ''' p_LoadExternalDocuments drains it one document per idle tick.
    ''' </summary>
    Private o_ExtDocQueue As clsDocumentPile
    Private e_ActiveEventHandler As enumActiveEventHandlers = enumActiveEventHandlers.aeh_None
    Private b_UIReady As Boolean = False
    ''' <summary>
    ''' The item count and the time of its last change persist between idle calls, so f_UIReady can
    ''' tell whether the UI is still growing. j_UIItemsTimer starts at 0.
    ''' </summary>
    Private i_UIItemsCount As Integer = 0
    Private j_UIItemsTimer As Long = 0
    Private j_SplashTimer As Long = 0

    Private j_FlashTimer As Long = 0
    ''' <summary>
    ''' Toggled by p_FlashTimer.
    ''' </summary>
    Friend b_FlashState As Boolean = False

    ''' <summary>
    ''' Each registration has its own Try, so a failed flag is traced and the rest still register.
    ''' The failed field stays Nothing, and every enable function skips Nothing.
    ''' </summary>
    Friend Sub p_CreateEvents()
        Dim i_EventFlag As Integer

        Try
            i_EventFlag = mmEventFlag.mmEventFlagIdle
            m_EventIdle = m_MindManager.Events.AddUserInterfaceEvent(i_EventFlag)
        Catch er As Exception
            p_HandleError("While registering mmEventFlagIdle", "", er)
        End Try
        Try
            i_EventFlag = mmEventFlag.mmEventFlagDocumentActivated
            m_EventDocActivated = m_MindManager.Events.AddDocumentEvent(i_EventFlag)
        Catch er As Exception
            p_HandleError("While registering mmEventFlagDocumentActivated", "", er)
        End Try
        Try
            i_EventFlag = mmEventFlag.mmEventFlagDocumentClosed
            ' Registered with the extra arguments True, False, like the before-modified and
            ' deleted events. The deleted handler only acts on mmEventTimeBefore.
            m_EventDocClosing = m_MindManager.Events.AddDocumentEvent(i_EventFlag, True, False)
        Catch er As Exception
            p_HandleError("While registering mmEventFlagDocumentClosed", "", er)
        End Try
        Try
            i_EventFlag = mmEventFlag.mmEventFlagDocumentSelectionChanged
            m_EventSelectionChanged = m_MindManager.Events.AddDocumentEvent(i_EventFlag)
        Catch er As Exception
            p_HandleError("While registering mmEventFlagDocumentSelectionChanged", "", er)
        End Try
        Try
            i_EventFlag = mmEventFlag.mmEventFlagObjectModified
            ' The same flag is registered twice. The object created with True, False feeds
            ' m_EventBeforeObjectModified_Fire, and the one with default arguments feeds the after
            ' handler. If the first call throws, the second is never made.
            m_EventBeforeObjectModified = m_MindManager.Events.AddDocumentEvent(i_EventFlag, True, False)
            m_EventAfterObjectModified = m_MindManager.Events.AddDocumentEvent(i_EventFlag)
        Catch er As Exception
            p_HandleError("While registering mmEventFlagObjectModified", "", er)
        End Try
        Try
            i_EventFlag = mmEventFlag.mmEventFlagObjectAdded
            m_EventObjectAdded = m_MindManager.Events.AddDocumentEvent(i_EventFlag)
        Catch er As Exception
            p_HandleError("While registering mmEventFlagObjectAdded", "", er)
        End Try
        Try
            i_EventFlag = mmEventFlag.mmEventFlagObjectDeleted
            m_EventObjectDeleted = m_MindManager.Events.AddDocumentEvent(i_EventFlag, True, False)
        Catch er As Exception
            p_HandleError("While registering mmEventFlagObjectDeleted", "", er)
        End Try

        ' Must exist before the first document-activated or idle event, since both use the queue
        ' without a Nothing check.
        o_ExtDocQueue = New clsDocumentPile
        o_ExtDocQueue.Destroy()

    End Sub

    ''' <summary>
    ''' Groups are switched off first, then each field is dropped. The final release frees the slot,
    ''' so a later p_CreateEvents starts with aeh_None.
    ''' </summary>
    Friend Sub p_DestroyEvents()

        f_EnableDocumentEvents(False)
        f_EnableTopicEvents(False)
        f_EnableIdleEvents(False)
        p_DestroyEvent(m_EventIdle)
        p_DestroyEvent(m_EventDocActivated)
        p_DestroyEvent(m_EventDocClosing)
        p_DestroyEvent(m_EventSelectionChanged)
        p_DestroyEvent(m_EventBeforeObjectModified)
        p_DestroyEvent(m_EventAfterObjectModified)
        p_DestroyEvent(m_EventObjectAdded)
        p_DestroyEvent(m_EventObjectDeleted)

        If o_ExtDocQueue IsNot Nothing Then
            o_ExtDocQueue.Destroy()
            o_ExtDocQueue = Nothing
        End If
        p_ReleaseEventHandler()

    End Sub

    ''' <summary>
    ''' ByRef so the module field itself becomes Nothing, and later enable calls skip it.
    ''' </summary>
    Private Sub p_DestroyEvent(ByRef m_Event As [Event])

        If m_Event IsNot Nothing Then
            m_Event.Enabled = False
            m_Event = Nothing
        End If

    End Sub

    Friend Sub p_EnableAllEvents(ByVal b_Enable As Boolean)

        f_EnableDocumentEvents(b_Enable)
        f_EnableTopicEvents(b_Enable)
        f_EnableIdleEvents(b_Enable)

    End Sub

    ''' <summary>
    ''' Acts on the document activated and closing events. Pass the same variable to the matching
    ''' restore.
    ''' </summary>
    Friend Sub p_SuspendDocumentEvents(ByRef b_Events As Boolean)

        b_Events = f_EnableDocumentEvents(False)

    End Sub

    Friend Sub p_RestoreDocumentEvents(ByRef b_Events As Boolean)

        f_EnableDocumentEvents(b_Events)

    End Sub

    ''' <summary>
    ''' Returns the OR of the previous states. If only DocActivated was on, this returns True, and
    ''' restoring with True turns both on.
    ''' </summary>
    Private Function f_EnableDocumentEvents(ByVal b_Enable As Boolean) As Boolean

        'Returns the original state of the events!

        Dim b_Status As Boolean = False

        If m_EventDocActivated IsNot Nothing Then
            b_Status = b_Status Or m_EventDocActivated.Enabled
            m_EventDocActivated.Enabled = b_Enable
        End If
        If m_EventDocClosing IsNot Nothing Then
            b_Status = b_Status Or m_EventDocClosing.Enabled
            m_EventDocClosing.Enabled = b_Enable
        End If

        Return b_Status

    End Function

    ''' <summary>
    ''' b_Events receives whether any topic event was on. Restoring True enables all four, even if
    ''' only one was on before. With nested suspends the inner one receives False and restores
    ''' nothing, so the events come back only at the outer restore.
    ''' </summary>
    Friend Sub p_SuspendTopicEvents(ByRef b_Events As Boolean)

        b_Events = f_EnableTopicEvents(False)

    End Sub

    Friend Sub p_RestoreTopicEvents(ByRef b_Events As Boolean)

        f_EnableTopicEvents(b_Events)

    End Sub

    Private Function f_EnableTopicEvents(ByVal b_Enable As Boolean) As Boolean

        'Returns the original state of the events!

        Dim b_Status As Boolean = False

        If m_EventBeforeObjectModified IsNot Nothing Then
            b_Status = b_Status Or m_EventBeforeObjectModified.Enabled
            m_EventBeforeObjectModified.Enabled = b_Enable
        End If
        If m_EventAfterObjectModified IsNot Nothing Then
            b_Status = b_Status Or m_EventAfterObjectModified.Enabled
            m_EventAfterObjectModified.Enabled = b_Enable
        End If
        If m_EventObjectAdded IsNot Nothing Then
            b_Status = b_Status Or m_EventObjectAdded.Enabled
            m_EventObjectAdded.Enabled = b_Enable
        End If
        If m_EventObjectDeleted IsNot Nothing Then
            b_Status = b_Status Or m_EventObjectDeleted.Enabled
            m_EventObjectDeleted.Enabled = b_Enable
        End If

        Return b_Status

    End Function

    Friend Function f_EnableIdleEvents(ByVal b_Enable As Boolean) As Boolean
        'Returns the original state of the events!

        Dim b_Status As Boolean = False

        If m_EventIdle IsNot Nothing Then
            b_Status = b_Status Or m_EventIdle.Enabled
            m_EventIdle.Enabled = b_Enable
        End If

        Return b_Status

    End Function

    Friend Function f_GetEventHandlerAsString() As String

        Return e_ActiveEventHandler.ToString

    End Function

    Friend Function f_IsEventHandlerFree() As Boolean

        Return (e_ActiveEventHandler = enumActiveEventHandlers.aeh_None)

    End Function

    Friend Sub p_TakeEventHandler(ByVal e_NewHandler As enumActiveEventHandlers)

        e_ActiveEventHandler = e_NewHandler

    End Sub

    ''' <summary>
    ''' Returns True only when the slot was free. Otherwise it falls through to the default False.
    ''' </summary>
    Friend Function f_TakeEventHandler(ByVal e_NewHandler As enumActiveEventHandlers) As Boolean
        'blocked if already set to something else or if same as current active event handler.
        If e_ActiveEventHandler = enumActiveEventHandlers.aeh_None Then
            e_ActiveEventHandler = e_NewHandler
            Return True
        End If

    End Function

    ''' <summary>
    ''' With no argument the slot is cleared unconditionally, as on normal exit. With a handler it
    ''' is cleared only if that handler still owns it, so a Catch block cannot free a slot taken by
    ''' another handler.
    ''' </summary>
    Friend Sub p_ReleaseEventHandler(Optional ByVal e_This As enumActiveEventHandlers = enumActiveEventHandlers.aeh_None)

        If e_This = enumActiveEventHandlers.aeh_None Then
            e_ActiveEventHandler = enumActiveEventHandlers.aeh_None
        ElseIf e_ActiveEventHandler = e_This Then
            e_ActiveEventHandler = enumActiveEventHandlers.aeh_None
        End If

    End Sub

    ''' <summary>
    ''' External documents are queued instead of activated here, because they may not be loaded yet.
    ''' The idle handler activates them later.
    ''' </summary>
    Friend Sub p_EventDocActivated_Fire(ByVal eventFlag As Integer, ByVal time As Mindjet.MindManager.Interop.MmEventTime, ByVal pSource As Object, ByRef pExtra As Object) Handles m_EventDocActivated.Fire

        'PowerMaps manages its active map automatically using this event

        Try
            If f_WatchFlag(clsTracePane.enumWatchFlags.twf_Events) Then
                p_Trace(clsTracePane.enumTraceLevel.trl_Events, NameOf(p_EventDocActivated_Fire) & "()")
            End If

            Dim m_Document As Document = f_ObjectToDocument(pSource)
            If m_Document IsNot Nothing Then

                Dim b_ExtDoc As Boolean = m_Document.ExternalDocument.IsExternal
                If b_ExtDoc Then
                    o_ExtDocQueue.Add(m_Document)
                Else
                    p_HandleDocumentActivation(m_Document)
                End If

                m_Document = Nothing
            End If
        Catch Ex As System.Exception
            p_Trace(clsTracePane.enumTraceLevel.trl_ERROR, f_GetExceptionText(Ex, NameOf(p_EventDocActivated_Fire) & "(Catch) = "))
        End Try

    End Sub

    ''' <summary>
    ''' When the slot is held, the activation is skipped without a trace line.
    ''' </summary>
    Friend Sub p_HandleDocumentActivation(ByVal m_Document As Document)

        'we need a workaround for external docs
        'as MM confirms that a document is "live" before its internal ExternalDocument object is fully loaded so we cannot check for its valid state

        If f_IsEventHandlerFree() Then
            p_TakeEventHandler(enumActiveEventHandlers.aeh_DocActivated)
            Try
                p_ActivateDocument(m_Document)
                p_ReleaseEventHandler()
            Catch ex As Exception
                p_Trace(clsTracePane.enumTraceLevel.trl_ERROR, f_GetExceptionText(ex, NameOf(p_HandleDocumentActivation) & "(Catch) = "))
                p_ReleaseEventHandler(enumActiveEventHandlers.aeh_DocActivated)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Nothing is ignored. A live document that is not fully loaded deactivates the current map
    ''' instead of activating.
    ''' </summary>
    Friend Sub p_ActivateDocument(ByVal m_Document As Document)

        If m_Document IsNot Nothing Then
            If f_IsDocumentValid(m_Document) Then
                o_Maps.ActivateDocument(m_Document)
            Else
                'document IS live (not doomed) but still not fully loaded
                o_Maps.DeactivateDocument()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Handles at most one document per call. The first document that is not loading is activated
    ''' or dropped, and the loop exits right after Remove, so it never carries on over a shrunk
    ''' queue. Documents still loading stay queued for later idle ticks. Indexing is 1-based.
    ''' </summary>
    Private Sub p_LoadExternalDocuments()
        'see if any external docs pending

        If o_ExtDocQueue.Count > 0 Then
            Dim b_Valid As Boolean
            Dim b_InProgress As Boolean
            Dim m_Document As Document

            For i = 1 To o_ExtDocQueue.Count
                m_Document = o_ExtDocQueue.Item(i)

                'this external document event can be invalid against a partially loaded external document
                'just exit (don't activate it) if this is false
                b_Valid = True
                ' When f_IsDocumentValid is False, b_InProgress stays False. The document is still
                ' passed to p_ActivateDocument, which deactivates, and it is then removed from the
                ' queue.
                b_InProgress = False
                Try
                    If f_IsDocumentValid(m_Document) Then
                        If m_Document.ExternalDocument.IsExternal Then
                            b_InProgress = m_Document.ExternalDocument.IsLoading
                        End If
                    End If
                Catch ex As Exception
                    'mm8 strange new error when user attempts to do this whilst not the active MM9 document when an external MM8 document window from PM is completely hidden by the active MM9 document window
                    b_Valid = False
                End Try

                If b_Valid Then
                    If b_InProgress Then
                        Continue For
                    End If
                    p_ActivateDocument(m_Document)
                    o_ExtDocQueue.Remove(m_Document)
                    Exit For
                Else
                    p_Trace(clsTracePane.enumTraceLevel.trl_ERROR, NameOf(p_LoadExternalDocuments) & "(): document out of scope, cancelling wait")
                    o_ExtDocQueue.Remove(m_Document)
                    Exit For
                End If
            Next i
            m_Document = Nothing
        End If

    End Sub

    ''' <summary>
    ''' The document is removed only when the slot is free. A close that arrives during another
    ''' handler is dropped, and o_Maps keeps that document.
    ''' </summary>
    Friend Sub p_EventDocClosing_Fire(ByVal eventFlag As Integer, ByVal time As Mindjet.MindManager.Interop.MmEventTime, ByVal pSource As Object, ByRef pExtra As Object) Handles m_EventDocClosing.Fire
        'document is under way of being removed from PowerMaps' control.

        Dim i_DocCount As Integer = 0

        Try
            If f_WatchFlag(clsTracePane.enumWatchFlags.twf_Events) Then
                p_Trace(clsTracePane.enumTraceLevel.trl_Events, NameOf(p_EventDocClosing_Fire) & "()")
            End If

            i_DocCount = m_MindManager.Documents(False).Count

            Dim m_Document As Document = f_ObjectToDocument(pSource)

            If m_Document IsNot Nothing Then

                If f_IsEventHandlerFree() Then
                    p_TakeEventHandler(enumActiveEventHandlers.aeh_DocClosing)
                    If f_IsDocumentValid(m_Document) Then
                        o_Maps.RemoveDocument(m_Document)
                    Else
                        'document is still live (not doomed) but not fully loaded (external document)
                        o_Maps.DeactivateDocument()
                    End If
                    p_ReleaseEventHandler()
                End If

                m_Document = Nothing

            End If
        Catch Ex As System.Exception
            p_Trace(clsTracePane.enumTraceLevel.trl_ERROR, f_GetExceptionText(Ex, NameOf(p_EventDocClosing_Fire) & "(Catch) = "))
            p_ReleaseEventHandler(enumActiveEventHandlers.aeh_DocClosing)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on every host idle tick. Until f_UIReady reports a stable UI, nothing else happens
    ''' here: no queue processing, no map update, no pane refresh.
    ''' </summary>
    Friend Sub m_EventIdle_Fire(ByVal eventFlag As Integer, ByVal time As Mindjet.MindManager.Interop.MmEventTime, ByVal pSource As Object, ByRef pExtra As Object) Handles m_EventIdle.Fire

        Try
            If f_IsEventHandlerFree() Then
                p_TakeEventHandler(enumActiveEventHandlers.aeh_Idle)

                If Not b_UIReady Then
                    b_UIReady = f_UIReady()
                    If b_UIReady Then
                        ' ShowDialog blocks until the splash closes while the Idle slot is still
                        ' held. Topic and document events that arrive meanwhile are traced as
                        ' blocked.
                        p_ModalSplash()
                    End If
                Else

                    ' Only ever called here with False, so it only closes a visible splash once 12
                    ' s have passed since the last p_TimedSplash(True).
                    p_TimedSplash(False)

                    p_LoadExternalDocuments()
                    'this capacity works very well -
                    'it allows management of data that cannot be acquired on load, such as the UID of a priority icon

                    If o_HotListPane.NewlyVisible Then
                        o_HotListPane.UpdateControls(False)
                        o_HotListPane.UpdateHotList()
                    End If

                    ' RunUpdate runs on every idle tick while a valid map exists.
                    If o_Maps.HasValidMap Then
                        'iterate the docs/maps
                        o_Maps.ActiveMap.RunUpdate()
                        o_HotListPane.UpdateControls(False)
                    End If

                End If

                p_ReleaseEventHandler()
            Else
                p_Trace(clsTracePane.enumTraceLevel.trl_ERROR, "p_EventIdle_Fire() blocked by " & f_GetEventHandlerAsString)      'issue - flat out blocking
            End If
        Catch ex As System.Exception
            p_Trace(clsTracePane.enumTraceLevel.trl_ERROR, f_GetExceptionText(ex, NameOf(m_EventIdle_Fire) & "(Catch) = "))
            p_ReleaseEventHandler(enumActiveEventHandlers.aeh_Idle)
        End Try

        'special handling
        'we will report the UIReady which is simply a case of some UI factors, and so possibly cannot be captured on the lightweight load() event

    End Sub

    ''' <summary>
    ''' Ready means the count of UI items has not changed for at least 2 s. Example: successive
    ''' ticks counting 40, 55, 55 reset the timer at 40 and again at 55. The result becomes ready
    ''' once 2 s have passed since 55 first appeared. The first successful count always differs from
    ''' the initial 0, so the first tick never reports ready.
    ''' </summary>
    Private Function f_UIReady() As Boolean

        'check whether Idle event is being called when items are still being added to the following collections:
        '     ExternalDocuments.RibbonTabs.RibbbonGroups.RibbbonGroups.Control
        '     QuickAccessControls
        '     RibbonApplicationMenu.MenuControls
        '     BusinessTypeRegistry
        '     ControlStripTypeRegistry
        '     CustomMdiWindows
        '     Events
        '     TaskPanes
        '     Documents + their ActiveMaps.Topics.TopicMaps?
        '     OptionPanes
        '   Application.

        Dim b_UIReady As Boolean
        Dim i_Items As Integer
        Dim j_Time As Long = DateTime.Now.Ticks
        Dim o_RibbonGroup As RibbonGroup
        Dim o_RibbonTab As RibbonTab

        i_Items = 0

        Try
            With m_MindManager
                For Each o_RibbonTab In .Ribbon.Tabs
                    i_Items += 1
                    For Each o_RibbonGroup In o_RibbonTab.Groups
                        i_Items += 1
                        i_Items += o_RibbonGroup.GroupControls.Count
                    Next o_RibbonGroup
                Next o_RibbonTab

                i_Items += .Ribbon.ApplicationMenu.MenuControls.Count

                i_Items += .BusinessTypeRegistry.Count
                i_Items += .ControlStripTypeRegistry.Count
                i_Items += .CustomMdiWindows.Count
                i_Items += .Events.Count
                i_Items += .TaskPanes.Count
                i_Items += .OptionPanes.Count

                i_Items += .Documents(True).Count
            End With
        Catch ex As Exception
            ' A failed count becomes 0, which skips the reset branch. Because j_UIItemsTimer
            ' starts at 0, a failure before any successful count reports ready at once.
            i_Items = 0
        End Try

        b_UIReady = False
        If (i_Items > 0) And (i_Items <> i_UIItemsCount) Then
            'processing still ongoing, or user is adding menus/buttons etc on-the-fly (some developers like to flash up new ones to the UI then remove them afterwards)
            'I have seen this done with macros that create many buttons to access macros and when this is done, the new buttons appear in stages after idle event triggers
            'and after splash screen (because it is modal) so always wait for this to complete (but dont wait forever in case user really wants to add stuff or the count is unrealistic)
            i_UIItemsCount = i_Items
            j_UIItemsTimer = j_Time
        Else
            'wait if within 2 seconds in case more items are still being added
            If j_Time >= j_UIItemsTimer + 2 * 10000000L Then
                ' Ready once j_Time is 20,000,000 ticks (2 s) past the last change.
                b_UIReady = True
            End If
        End If

        o_RibbonTab = Nothing
        o_RibbonGroup = Nothing
        Return b_UIReady

    End Function

    ''' <summary>
    ''' Only toggles when called, and at most once every 5 * 1,000,000 ticks = 500 ms.
    ''' </summary>
    Friend Sub p_FlashTimer()

        'determine if the timer has elapsed
        'if it has then pass it into the flash "on/off" state
        'and restart the timer.

        Dim j_Time As Long = DateTime.Now.Ticks
        If j_Time >= j_FlashTimer + (5 * 1000000L) Then
            b_FlashState = Not b_FlashState
            j_FlashTimer = j_Time
        End If

    End Sub

    ''' <summary>
    ''' True shows the splash and starts the hold. False closes a visible splash once the hold has
    ''' passed. With ShowSplash off nothing happens, even to a form that is already visible.
    ''' </summary>
    Friend Sub p_TimedSplash(b_Show As Boolean)

        'intercepts the Idle event
        'If the splash screen is enabled, shows it and sets the timer
        'then clears the timer and removes the booting text after 12 seconds

        If o_frmSplash Is Nothing And o_Options.ShowSplash Then
            o_frmSplash = New frmSplash
        End If

        If o_frmSplash IsNot Nothing And o_Options.ShowSplash Then
            If b_Show Then
                o_frmSplash.Show()
                j_SplashTimer = DateTime.Now.Ticks
            ElseIf o_frmSplash.Visible Then
                ' Compares against the show time plus 120,000,000 ticks (12 s).
                If (j_SplashTimer + J_SplashHold * 10000000L) < DateTime.Now.Ticks Then
                    o_frmSplash.Close()
                    o_frmSplash.Dispose()
                    o_frmSplash = Nothing
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Blocks the caller until the form closes. The form is its own, not o_frmSplash, so the
    ''' timed splash on an idle tick never closes it.
    ''' </summary>
    Friend Sub p_ModalSplash()

        If o_Options.ShowSplash Then
            Dim o_frmModal As New frmSplash
            o_frmModal.ShowDialog()
            o_frmModal.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Only acts on mmEventTimeAfter. A new boundary yields its topic, and a new relationship
    ''' yields up to two connected topics. Those topics get BeforeModified then AfterModified. Only
    ''' a plain new topic gets tce_Added.
    ''' </summary>
    Friend Sub m_EventObjectAdded_Fire(ByVal eventFlag As Integer, ByVal time As Mindjet.MindManager.Interop.MmEventTime, ByVal pSource As Object, ByRef pExtra As Object) Handles m_EventObjectAdded.Fire

        'turn off modify and turn on modified and fire them in order

        Dim i_TopicCount As Integer

        Const TOPIC_COUNT_MAX = 1

        ' TOPIC_COUNT_MAX is the upper bound, giving slots 0 and 1: enough for both ends of a
        ' relationship.
        Dim m_Topics(TOPIC_COUNT_MAX) As Topic

        i_TopicCount = -1

        Try
            If f_WatchFlag(clsTracePane.enumWatchFlags.twf_Events) Then
                p_Trace(clsTracePane.enumTraceLevel.trl_Events, NameOf(m_EventObjectAdded_Fire) & "() for " + pSource.GetType.ToString)
            End If

            If time = mmEventTime.mmEventTimeAfter Then

                Dim m_DocumentObject As DocumentObject = f_ObjectToDocumentObject(pSource)
                'When an object has been added, the event is ONLY fired From / for the NEW object - but, if the object is a BOUNDARY/RELATIONSHIP (groups of topics) then this event is fired for the OBSERVER TOPIC/RELATIONSHIP too (rather than the nested container), and so we need to fix THAT oversight before handling the observer event
                Dim b_FireModified As Boolean = False

                If m_DocumentObject IsNot Nothing Then
                    Select Case m_DocumentObject.Type
                        Case mmDocumentObjectType.mmDocumentObjectBoundary
                            'topic added
                            i_TopicCount += 1
                            m_Topics(i_TopicCount) = CType(pSource, Boundary).Topic
                            b_FireModified = True
                        Case mmDocumentObjectType.mmDocumentObjectRelationship
                            'relationship (subtopic added?)
                            Dim m_Relationship As Relationship = pSource
                            b_FireModified = True

                            'find out which topics are attached
                            If (f_ObjectToDocumentObject(m_Relationship.ConnectedObject1).Type = mmDocumentObjectType.mmDocumentObjectTopic) Then
                                i_TopicCount += 1
                                m_Topics(i_TopicCount) = m_Relationship.ConnectedObject1
                            End If
                            If (f_ObjectToDocumentObject(m_Relationship.ConnectedObject2).Type = mmDocumentObjectType.mmDocumentObjectTopic) Then
                                i_TopicCount += 1
                                m_Topics(i_TopicCount) = m_Relationship.ConnectedObject2
                            End If

                            m_Relationship = Nothing

                        Case mmDocumentObjectType.mmDocumentObjectTopic
                            'topic added
                            i_TopicCount += 1
                            m_Topics(i_TopicCount) = pSource

                    End Select

                    m_DocumentObject = Nothing

                End If

                If i_TopicCount >= 0 Then
                    If f_IsEventHandlerFree() Then

                        p_TakeEventHandler(enumActiveEventHandlers.aeh_ObjectAdded)
                        ' Works from the highest index down, so a relationship's second end is
                        ' notified first. Topics whose document is not in o_Maps are skipped.
                        Do While i_TopicCount >= 0
                            'Topic added so fire the TopicAdded event for the TopicMap class
                            If o_Maps.ContainsDocument(m_Topics(i_TopicCount).Document) Then
                                If b_FireModified Then
                                    'a relationship or a boundary has been added - fire the modified event for the observer topic
                                    o_Maps.Map(m_Topics(i_TopicCount).Document).NotifyTopicChange(m_Topics(i_TopicCount), enumTopicChangeNotifications.tce_BeforeModified)
                                    o_Maps.Map(m_Topics(i_TopicCount).Document).NotifyTopicChange(m_Topics(i_TopicCount), enumTopicChangeNotifications.tce_AfterModified)
                                Else
                                    'a regular (non subtopic) topic has been added - fire the added event
                                    o_Maps.Map(m_Topics(i_TopicCount).Document).NotifyTopicChange(m_Topics(i_TopicCount), enumTopicChangeNotifications.tce_Added)
                                End If
                            End If
                            m_Topics(i_TopicCount) = Nothing
                            i_TopicCount -= 1
                        Loop
                        p_ReleaseEventHandler()

                    Else
                        p_Trace(clsTracePane.enumTraceLevel.trl_ERROR, NameOf(m_EventObjectAdded_Fire) & "() blocked by " & f_GetEventHandlerAsString)
                    End If
                End If
            End If
        Catch ex As System.Exception
            p_Trace(clsTracePane.enumTraceLevel.trl_ERROR, f_GetExceptionText(ex, NameOf(m_EventObjectAdded_Fire) & "(Catch) = "))
            p_ReleaseEventHandler(enumActiveEventHandlers.aeh_ObjectAdded)
        End Try

        'Dump the array ASAP as it gets re-dimmed each time this sub is run
        m_Topics(0) = Nothing
        m_Topics(1) = Nothing
    End Sub

    Friend Sub m_EventObjectDeleted_Fire(ByVal eventFlag As Integer, ByVal time As Mindjet.MindManager.Interop.MmEventTime, ByVal pSource As Object, ByRef pExtra As Object) Handles m_EventObjectDeleted.Fire

        Try
            If f_WatchFlag(clsTracePane.enumWatchFlags.twf_Events) Then
                p_Trace(clsTracePane.enumTraceLevel.trl_Events, NameOf(m_EventObjectDeleted_Fire) & "() for " + pSource.GetType.ToString)
            End If

            ' Only the before time is handled. The before-modified event is switched off here even
            ' when the slot is held. It comes back on only in m_EventAfterObjectModified_Fire,
            ' when that handler finds a topic. Until then no BeforeModified notifications are
            ' raised.
            If time = mmEventTime.mmEventTimeBefore Then

                'The event count is thrown off when objects are merged (TT306) too.
                'Also count is thrown off if objects are removed caused by du-plicate entries in registry.
                'This event triggers when a couple of other less obvious things are done. Checks may need to go in for them but who cares for now?
                m_EventBeforeObjectModified.Enabled = False

                If f_IsEventHandlerFree() Then

                    p_TakeEventHandler(enumActiveEventHandlers.aeh_ObjectDeleted)

                    Dim m_DocumentObject As DocumentObject = f_ObjectToDocumentObject(pSource)

                    If m_DocumentObject IsNot Nothing Then
                        Select Case m_DocumentObject.Type
                            ' Boundaries and relationships go to NotifyObjectChange. Other object
                            ' types only produce the trace.
                            Case mmDocumentObjectType.mmDocumentObjectBoundary, mmDocumentObjectType.mmDocumentObjectRelationship
                                o_Maps.Map(m_DocumentObject.Document).NotifyObjectChange(m_DocumentObject, enumTopicChangeNotifications.tce_Deleted)
                            Case mmDocumentObjectType.mmDocumentObjectTopic
                                Dim m_Topic As Topic = pSource
                                o_Maps.Map(m_Topic.Document).NotifyTopicChange(m_Topic, enumTopicChangeNotifications.tce_Deleted)
                                m_Topic = Nothing
                        End Select
                        If f_WatchFlag(clsTracePane.enumWatchFlags.twf_Events) Then
                            p_Trace(clsTracePane.enumTraceLevel.trl_Events, f_Format(NameOf(m_EventObjectDeleted_Fire) & "() for %1%", m_DocumentObject.Type.ToString))
                        End If
                        m_DocumentObject = Nothing
                    End If
                    p_ReleaseEventHandler()
                Else
                    p_Trace(clsTracePane.enumTraceLevel.trl_ERROR, NameOf(m_EventObjectDeleted_Fire) & "() blocked by " & f_GetEventHandlerAsString)
                End If
            End If
        Catch ex As Exception
            p_Trace(clsTracePane.enumTraceLevel.trl_ERROR, f_GetExceptionText(ex, NameOf(m_EventObjectDeleted_Fire) & "(Catch) = "))
            p_ReleaseEventHandler(enumActiveEventHandlers.aeh_ObjectDeleted)
        End Try

    End Sub

    ''' <summary>
    ''' s_Id tags the raw, blocked and catch trace lines of a single call so they can be matched up.
    ''' </summary>
    Friend Sub m_EventBeforeObjectModified_Fire(ByVal eventFlag As Integer, ByVal time As Mindjet.MindManager.Interop.MmEventTime, ByVal pSource As Object, ByRef pExtra As Object) Handles m_EventBeforeObjectModified.Fire

        'check events fired on all calls to this sub, not just the ones that we want

        Dim i_TopicCount As Integer
        Dim m_DocumentObject As DocumentObject
        Dim s_Id As String = f_Random()
        m_DocumentObject = f_ObjectToDocumentObject(pSource)

        'Will never have more than two topics in this case
        Dim m_Topics(1) As Topic

        'i_TopicCount will be less than 0 before topic is added to the array
        i_TopicCount = -1

        Try
            If f_WatchFlag(clsTracePane.enumWatchFlags.twf_Events) Then
                p_Trace(clsTracePane.enumTraceLevel.trl_Events, "Raw " & NameOf(m_EventBeforeObjectModified_Fire) & "(" & s_Id & ") for " & pSource.GetType.ToString)
            End If

            If m_DocumentObject IsNot Nothing Then
                Select Case m_DocumentObject.Type

                    ' Only connected ends that are topics are notified; other connected object
                    ' types are ignored.
                    Case mmDocumentObjectType.mmDocumentObjectRelationship
                        Dim m_Relationship As Relationship = pSource

                        'Just look for topics as this indicates a sub-topic
                        If f_ObjectToDocumentObject(m_Relationship.ConnectedObject1).Type = mmDocumentObjectType.mmDocumentObjectTopic Then
                            i_TopicCount += 1
                            m_Topics(i_TopicCount) = m_Relationship.ConnectedObject1
                        End If

                        If f_ObjectToDocumentObject(m_Relationship.ConnectedObject2).Type = mmDocumentObjectType.mmDocumentObjectTopic Then
                            i_TopicCount += 1
                            m_Topics(i_TopicCount) = m_Relationship.ConnectedObject2
                        End If

                        m_Relationship = Nothing

                    Case mmDocumentObjectType.mmDocumentObjectTopic

                        'Just add to the array and step this event for the object with changed text
                        i_TopicCount += 1
                        m_Topics(i_TopicCount) = pSource

                End Select

                m_DocumentObject = Nothing

                If i_TopicCount >= 0 Then
                    If f_IsEventHandlerFree() Then

                        p_TakeEventHandler(enumActiveEventHandlers.aeh_BeforeObjectModified)
                        Do While i_TopicCount >= 0
                            'Topic change confirmed so fire the TopicChanged event for all open TopicMaps
                            If o_Maps.ContainsDocument(m_Topics(i_TopicCount).Document) Then
                                o_Maps.Map(m_Topics(i_TopicCount).Document).NotifyTopicChange(m_Topics(i_TopicCount), enumTopicChangeNotifications.tce_BeforeModified)
                            End If
                            i_TopicCount -= 1
                        Loop
                        p_ReleaseEventHandler()
                    Else
                        p_Trace(clsTracePane.enumTraceLevel.trl_ERROR, "Blocked " & NameOf(m_EventBeforeObjectModified_Fire) & "(" & s_Id & ") by " & f_GetEventHandlerAsString)
                    End If
                End If
            End If
        Catch ex As Exception
            p_Trace(clsTracePane.enumTraceLevel.trl_ERROR, f_GetExceptionText(ex, "m_EventBeforeObjectModified_Fire" & "(" & s_Id & ") Catch = "))
            p_ReleaseEventHandler(enumActiveEventHandlers.aeh_BeforeObjectModified)
        End Try

        'Dump the array
        m_Topics(0) = Nothing
        m_Topics(1) = Nothing

    End Sub

    ''' <summary>
    ''' Mirrors the before handler but sends tce_AfterModified.
    ''' </summary>
    Friend Sub m_EventAfterObjectModified_Fire(ByVal eventFlag As Integer, ByVal time As Mindjet.MindManager.Interop.MmEventTime, ByVal pSource As Object, ByRef pExtra As Object) Handles m_EventAfterObjectModified.Fire

        Dim m_DocumentObject As DocumentObject = f_ObjectToDocumentObject(pSource)
        Dim b_WatchFlag As Boolean
        Dim i_TopicCount As Integer

        'Will never have more than two topics in this case
        Dim m_Topics(1) As Topic

        'i_TopicCount will be less than 0 before topic is added to the array
        i_TopicCount = -1

        b_WatchFlag = f_WatchFlag(clsTracePane.enumWatchFlags.twf_Events)

        Try
            If b_WatchFlag Then
                p_Trace(clsTracePane.enumTraceLevel.trl_Events, "Raw " & NameOf(m_EventAfterObjectModified_Fire) & "() for " & pSource.GetType.ToString)
            End If

            If m_DocumentObject IsNot Nothing Then
                Select Case m_DocumentObject.Type

                    Case mmDocumentObjectType.mmDocumentObjectRelationship
                        Dim m_Relationship As Relationship = pSource

                        'Just look for topics as this indicates a sub-topic
                        If f_ObjectToDocumentObject(m_Relationship.ConnectedObject1).Type = mmDocumentObjectType.mmDocumentObjectTopic Then
                            i_TopicCount += 1
                            m_Topics(i_TopicCount) = m_Relationship.ConnectedObject1
                        End If

                        If f_ObjectToDocumentObject(m_Relationship.ConnectedObject2).Type = mmDocumentObjectType.mmDocumentObjectTopic Then
                            i_TopicCount += 1
                            m_Topics(i_TopicCount) = m_Relationship.ConnectedObject2
                        End If

                        m_Relationship = Nothing

                    Case mmDocumentObjectType.mmDocumentObjectTopic

                        'Just add to the array and step this event for the object with changed text
                        i_TopicCount += 1
                        m_Topics(i_TopicCount) = pSource

                End Select

                m_DocumentObject = Nothing
            End If

            If i_TopicCount >= 0 Then

                ' Undoes the disable done in the deletion handler. It runs before the slot check,
                ' so even a blocked call turns the event back on. An after event with no topic
                ' leaves it off.
                m_EventBeforeObjectModified.Enabled = True

                If f_IsEventHandlerFree() Then

                    p_TakeEventHandler(enumActiveEventHandlers.aeh_AfterObjectModified)

                    Do While i_TopicCount >= 0
                        'Topic change confirmed so fire the TopicChanged event for all open TopicMaps
                        If b_WatchFlag Then
                            p_Trace(clsTracePane.enumTraceLevel.trl_Events, "Topic " & NameOf(m_EventAfterObjectModified_Fire) & "(Time=" & time.ToString & ") for topic " & f_Quote(f_CleanTopicText(m_Topics(i_TopicCount).Text)))
                        End If

                        If o_Maps.ContainsDocument(m_Topics(i_TopicCount).Document) Then
                            o_Maps.Map(m_Topics(i_TopicCount).Document).NotifyTopicChange(m_Topics(i_TopicCount), enumTopicChangeNotifications.tce_AfterModified)
                        End If

                        i_TopicCount -= 1
                    Loop

                    p_ReleaseEventHandler()
                Else
                    p_Trace(clsTracePane.enumTraceLevel.trl_ERROR, "Blocked " & NameOf(m_EventAfterObjectModified_Fire) & "() by " & f_GetEventHandlerAsString)
                End If
            End If
        Catch ex As Exception
            p_Trace(clsTracePane.enumTraceLevel.trl_ERROR, f_GetExceptionText(ex, NameOf(m_EventAfterObjectModified_Fire) & "() Catch = "))
            p_ReleaseEventHandler(enumActiveEventHandlers.aeh_AfterObjectModified)
        End Try

        'Dump the array
        m_Topics(0) = Nothing
        m_Topics(1) = Nothing

    End Sub

    ''' <summary>
    ''' Takes no handler slot, so it runs even while another handler holds the slot.
    ''' </summary>
    Private Sub m_EventSelectionChanged_Fire(ByVal eventFlag As Integer, ByVal time As Mindjet.MindManager.Interop.MmEventTime, ByVal pSource As Object, ByRef pExtra As Object) Handles m_EventSelectionChanged.Fire

        'Strips button combo will be updated on the SelectionChanged event.
        'but at idle time, to prevent screen flicker.

        Dim b_WatchFlag As Boolean = f_WatchFlag(clsTracePane.enumWatchFlags.twf_Events)

        'Disregard the document object pSource
        'and fire off the events for each of the open topicmaps

        Dim m_Document As Document = f_ObjectToDocument(pSource)
        'Do not check if the document is activated here

        Try
            If b_WatchFlag Then
                p_Trace(clsTracePane.enumTraceLevel.trl_Events, NameOf(m_EventSelectionChanged_Fire) & "() on " & pSource.GetType.ToString)
            End If

            If (m_Document IsNot Nothing) AndAlso o_Maps.ContainsDocument(m_Document) Then
                'PowerMaps does not record the selected topic directly in the Topicmap class as it changes too often to do so remember if the topic is highlighted or not
                o_Maps.Map(m_Document).NotifySelectionChange()

                'MOVED THE REST OF THE CONTROLS TO THE EventIdle CONTROL
            End If
        Catch ex As Exception
            p_Trace(clsTracePane.enumTraceLevel.trl_ERROR, f_GetExceptionText(ex, NameOf(m_EventSelectionChanged_Fire) & "(Catch) = "))
        End Try

        m_Document = Nothing

    End Sub

End Module

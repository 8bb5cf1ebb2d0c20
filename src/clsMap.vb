Imports Mindjet.MindManager.Interop
Imports System.Windows.Forms
Imports System.Drawing
Friend Class clsMap

  Private Const N_SlowUpdateRate As Integer = 3                     ' Number of cycles between Markers during auto-update.
  Private Const N_FastUpdateRate As Integer = 99                    ' Number of cycles between Markers during ReloadMap.

  Private Const T_ImageNone As String = "none_16"         ' Default image (used for 'invisible' group legends)
  Private Const T_ImageTopic As String = "topic_16"       ' Default image in Hotlist treeview control
  Private Const T_ImageMissing As String = "missing_16"   ' Image used in Settings for unidentified markers/icons
  ''' <summary>
  ''' Node Tag values tell p_SetNodeToolTip which tooltip text to build. Every node must get one
  ''' before its tooltip is set.
  ''' </summary>
  Private Const T_GroupNodeTag As String = "G"
  Private Const T_MarkerNodeTag As String = "M"
  Private Const T_TopicNodeTag As String = "T"

  Private m__Document As Document
  Private b__IsValidMap As Boolean = False
  Private o__ManagedMarkerSet As clsMapMarkerSet = Nothing
  Private o__AllMarkers As clsMapMarkerSet = Nothing
  ''' <summary>
  ''' ActiveModeEvents gates deletion tracking. AutoModeEvents gates tracking of additions,
  ''' modifications and filtering.
  ''' </summary>
  Private b__ActiveMode As Boolean = False
  Private b__ActiveModeEvents As Boolean = False
  Private b__AutoMode As Boolean = False
  Private b__AutoModeEvents As Boolean = False
  Private b__AllTopicsChanged As Boolean = False
  Private b__ConfigIsStale As Boolean = False
  ''' <summary>
  ''' This is True between a swc_Restart and the Finished or Aborted response. While it is set,
  ''' RunUpdate advances the current update instead of starting another.
  ''' </summary>
  Private b__UpdateInProgress As Boolean = False
  ''' <summary>
  ''' Nothing means no central topic has been seen yet. The next RunUpdate records it without a
  ''' rebuild.
  ''' </summary>
  Private m__CentralTopic As Topic = Nothing
  Private i__UpdateRate As Integer = N_SlowUpdateRate
  Private o__ChangePool As clsTopicPool = Nothing
  Private o__ParentPool As clsTopicPool = Nothing
  Private o__CustomIcons As clsCustomIcons = Nothing
  ''' <summary>
  ''' This holds topics known to be filtered, so AfterModified can tell a newly filtered or newly
  ''' unfiltered topic from an unchanged one.
  ''' </summary>
  Private o__FilteredCache As clsTopicPile = Nothing
  Private o__HotList As clsHotList = Nothing

  '------------------------------------------------------------------------------
  '                      Destroy
  '------------------------------------------------------------------------------
  ' Release the resources of this object
  '------------------------------------------------------------------------------
  Friend Sub Destroy()

    If o__ManagedMarkerSet IsNot Nothing Then

      o__ManagedMarkerSet.Destroy()
      o__ManagedMarkerSet = Nothing
    End If
    If o__AllMarkers IsNot Nothing Then

      o__AllMarkers.Destroy()
      o__AllMarkers = Nothing
    End If

    If o__FilteredCache IsNot Nothing Then

      o__FilteredCache.Destroy()
      o__FilteredCache = Nothing
    End If
    m__CentralTopic = Nothing
    m__Document = Nothing

    If o__ChangePool IsNot Nothing Then

      o__ChangePool.Destroy()
      o__ChangePool = Nothing
    End If

    If o__ParentPool IsNot Nothing Then

      o__ParentPool.Destroy()
      o__ParentPool = Nothing
    End If

    If o__CustomIcons IsNot Nothing Then

      o__CustomIcons.Destroy()
      o__CustomIcons = Nothing
    End If

    If o__HotList IsNot Nothing Then

      o__HotList.Destroy()
      o__HotList = Nothing
    End If

    If o__TreeView IsNot Nothing Then

      Try
        ' A tree view that was never placed on a form has no parent to leave.
        If o__TreeView.Parent IsNot Nothing Then o__TreeView.Parent.Controls.Remove(o__TreeView)
        o__TreeView.ImageList.Dispose()
        o__TreeView.Dispose()
      Catch ex As Exception
      End Try
      ' These references are cleared outside the Try, so they are dropped even when the removal
      ' above failed.
      o__TreeView.ImageList = Nothing
      o__TreeView = Nothing
    End If

  End Sub

  '------------------------------------------------------------------------------
  '                      Constructor
  '------------------------------------------------------------------------------
  ' Create the Map for this Document.
  '------------------------------------------------------------------------------
  Friend Sub New(ByVal m_Document As Document)

    Me.m__Document = m_Document

    ' Only map and blank-map documents are valid. For any other type, the baseline conversion,
    ' mode restore and all Notify handlers do nothing.
    b__IsValidMap = ((m__Document.Type = MmDocumentType.mmDocTypeMap) Or (m__Document.Type = MmDocumentType.mmDocTypeBlankMap))


    Me.o__ManagedMarkerSet = New clsMapMarkerSet(Me)
    Me.o__AllMarkers = New clsMapMarkerSet(Me)
    ' The parent pool remembers the parents of selected objects, so deletions can be traced back
    ' to the topics they affect.
    Me.o__ParentPool = New clsTopicPool(100&)
    ' The change pool holds the topics that are waiting for a marker update in auto mode.
    Me.o__ChangePool = New clsTopicPool(0&)
    Me.o__CustomIcons = New clsCustomIcons
    Me.o__FilteredCache = New clsTopicPile()
    Me.o__HotList = New clsHotList(Me)

    Me.o__TreeView = New TreeView()
    With Me.o__TreeView

      .Visible = False
      .BorderStyle = BorderStyle.Fixed3D
      .ItemHeight = 19

      .ShowLines = True
      .HotTracking = True
      .Scrollable = True
      .Nodes.Clear()

      ' The "none" image is the tree's default, so nodes without their own image key show it.
      .ImageList = New ImageList

      .ImageList.Images.Add(T_ImageNone, CType(My.Resources.ResourceManager.GetObject(T_ImageNone), Bitmap))
      .ImageKey = T_ImageNone
      .SelectedImageKey = T_ImageNone

      .ShowNodeToolTips = True

      .Nodes.Clear()


    End With

    If Me.b__IsValidMap Then

      ' Dates are shifted before the modes are restored, so any marker update triggered by the
      ' restore sees the moved dates.
      Me.p_ConvertBaselineDates()
      Me.TreeViewEditing = f_ReadDocSetting(m_Document, "EditFromTreeview", B_DefTreeViewEditing)
      Me.HideCompletedTasks = f_ReadDocSetting(m_Document, "HideCompletedTasks", B_DefHideCompletedTasks)


      Me.m__CentralTopic = Nothing        ' Prompt for central topic change at next Update.
      Me.ChangeAutoMode(f_ReadDocSetting(m_Document, "AutoMode", B_DefAutoMode))
      ' ChangeAutoMode(True) already activates the map, so the ActiveMode setting is consulted
      ' only when auto mode is off.
      If Not Me.AutoMode Then
        Me.ChangeActiveMode(f_ReadDocSetting(m_Document, "ActiveMode", B_DefActiveMode))
      End If


    End If
  End Sub

  '------------------------------------------------------------------------------
  '                      BASELINE BACKDATE CONVERSION 
  '------------------------------------------------------------------------------
  ' Expect that there can only be one at most.
  '------------------------------------------------------------------------------
  Private Sub p_ConvertBaselineDates()

    ' Declare Private Data Members
    Const T_AttrBaselineDate As String = "Baseline.Date"
    Const T_AttrBaselineFormat As String = "Baseline.Format"
    Const T_AttrBaselinePrompt As String = "Baseline.Prompt"

    Dim b_UseUniversalDates As Boolean        ' Global Events on/Off switch

    Dim dt_Backdate As DateTime, dt_Baseline As DateTime
    Dim o_Topic As Topic
    Dim o_TopicWrap As clsTopicWrapper
    Dim s_BaselineFormat As String, s_BaselineDate As String, s_BaselinePrompt As String

    ' Every failure in the conversion is swallowed, so a bad template never stops the map from
    ' loading.
    Try

      ' Expect that attributes can exist on the Central Topic
      ' otherwise disabled markers have no place to store their content
      If m__Document.CentralTopic.HasAttributesNamespace("PowerMarkers") Then

        If m__Document.CentralTopic.Attributes("PowerMarkers").HasAttribute(T_AttrBaselineFormat) Then
          If m__Document.CentralTopic.Attributes("PowerMarkers").HasAttribute(T_AttrBaselineDate) Then

            o_TopicWrap = Nothing
            o_Topic = Nothing

            s_BaselineFormat = m__Document.CentralTopic.Attributes("PowerMarkers").GetAttributeValue(T_AttrBaselineFormat).Trim
            s_BaselineDate = m__Document.CentralTopic.Attributes("PowerMarkers").GetAttributeValue(T_AttrBaselineDate).Trim
            ' ParseExact uses the stored format strictly. A date that does not match it throws,
            ' and the outer handler swallows the error before the Baseline attributes are deleted.
            ' The conversion is therefore attempted again each time a map object is built for this
            ' document.
            dt_Backdate = System.DateTime.ParseExact(s_BaselineDate, s_BaselineFormat, Nothing).Date

            ' Today is the baseline unless the prompt dialog below returns another date.
            dt_Baseline = o_Calendar.Today
            If m__Document.CentralTopic.Attributes("PowerMarkers").HasAttribute(T_AttrBaselinePrompt) Then

              s_BaselinePrompt = m__Document.CentralTopic.Attributes("PowerMarkers").GetAttributeValue(T_AttrBaselinePrompt).Trim
              If s_BaselinePrompt.Length > 0 Then

                o_frmDatePicker.Prompt = s_BaselinePrompt
                o_frmDatePicker.TargetDate = dt_Baseline
                If o_frmDatePicker.ShowDialog() = DialogResult.OK Then
                  dt_Baseline = o_frmDatePicker.TargetDate
                End If
              End If
              ' The prompt attribute is deleted whether or not the dialog was shown or confirmed,
              ' so the user is asked at most once. A cancelled dialog keeps today's date as the
              ' baseline.
              m__Document.CentralTopic.Attributes("PowerMarkers").DeleteAttribute(T_AttrBaselinePrompt)
            End If
            p_RefreshCalendar()
            p_SuspendTopicEvents(b_UseUniversalDates)

            ' This visits every topic in the map, including subtopics, so every dated task is
            ' moved by the same baseline.
            For Each o_Topic In m__Document.Range(MmRange.mmRangeMap, True)
              o_TopicWrap = New clsTopicWrapper(o_Topic, b__HideCompletedTasks)
              If o_TopicWrap.HasStartDate Or o_TopicWrap.HasDueDate Then

                Try
                  With o_Topic
                    If .Task.DurationInHours > 0 Then
                      f_WriteTaskDurationInHours(.Task, 0)
                    End If
                    f_WriteTaskDueDate(.Task, o_Calendar.NullDate)
                    f_WriteTaskStartDate(.Task, o_Calendar.NullDate)
                    f_WriteTaskDueDate(.Task, o_Calendar.NullDate)
                  End With
                Catch ex As Exception
                  ' A failure while clearing the dates is logged but does not stop the shifted
                  ' dates from being written below.
                  p_HandleError("While setting topic date to " & o_Calendar.NullDate.ToString & " during MM9 template load", ex.Message, ex)
                End Try
                Try
                  If o_TopicWrap.HasStartDate Then
                    ' The shift keeps each date's whole-day offset from the stored backdate. A start
                    ' date 14 days after the backdate becomes the baseline plus 14 days, and one 3
                    ' days before it becomes the baseline minus 3. Any time of day beyond a whole
                    ' day is dropped by .Days.
                    f_WriteTaskStartDate(o_Topic.Task, dt_Baseline.AddDays(o_TopicWrap.StartDate.Subtract(dt_Backdate).Days))
                  End If
                  If o_TopicWrap.HasDueDate Then
                    ' The due date is shifted by its own offset, so a task spanning 5 days keeps
                    ' spanning 5 days after the move.
                    f_WriteTaskDueDate(o_Topic.Task, dt_Baseline.AddDays(o_TopicWrap.DueDate.Subtract(dt_Backdate).Days))
                  End If
                Catch ex As Exception
                  ' A failure on one topic is logged and the others are still moved, so the
                  ' attributes below are purged and the map is not shifted twice.
                  p_HandleError("While shifting topic dates to the baseline during MM9 template load", ex.Message, ex)
                End Try
              End If
            Next

            ' Must purge attributes otherwise go round in circles
            m__Document.CentralTopic.Attributes("PowerMarkers").DeleteAttribute(T_AttrBaselineDate)
            m__Document.CentralTopic.Attributes("PowerMarkers").DeleteAttribute(T_AttrBaselineFormat)
            p_RestoreTopicEvents(b_UseUniversalDates)
            If o_TopicWrap IsNot Nothing Then
              o_TopicWrap.Destroy()
            End If
            o_TopicWrap = Nothing
            o_Topic = Nothing
          End If
        End If
      End If
    Catch ex As Exception
    End Try

  End Sub


  '------------------------------------------------------------------------------
  '                      Read-only m__Document property
  '------------------------------------------------------------------------------
  ' Get the Document for this Map.
  ' Unlike the method in clsMaps, this method does not check that the current 
  ' Topic is in primary scope. It assumes that the reference to the parent Maps 
  ' object retains the current Topic(ID).  
  '------------------------------------------------------------------------------
  Friend ReadOnly Property Document() As Document
    Get
      Return m__Document
    End Get
  End Property

  '------------------------------------------------------------------------------
  '                      IsValidMap property
  '------------------------------------------------------------------------------
  ' Identify maps from templates.
  '------------------------------------------------------------------------------
  Friend ReadOnly Property IsValidMap() As Boolean
    Get
      Return Me.b__IsValidMap
    End Get
  End Property

  '------------------------------------------------------------------------------
  '                       ManagedMarkerSet
  '          User-defined behavioural MarkerSet implemented for map.
  '------------------------------------------------------------------------------
  Friend ReadOnly Property ManagedMarkerSet() As clsMapMarkerSet
    Get
      Return Me.o__ManagedMarkerSet
    End Get
  End Property

  '------------------------------------------------------------------------------
  '                       CustomIcons
  '------------------------------------------------------------------------------
  Friend ReadOnly Property CustomIcons() As clsCustomIcons
    Get
      Return Me.o__CustomIcons
    End Get
  End Property

  '------------------------------------------------------------------------------
  '                       Hotlist
  '        MindManager 9 Topic Hotlist associated with Automarker Settings
  '------------------------------------------------------------------------------
  Friend ReadOnly Property HotList() As clsHotList
    Get
      Return Me.o__HotList
    End Get
  End Property

  '------------------------------------------------------------------------------
  '                       TreeViewEditing
  '------------------------------------------------------------------------------
  Friend Property TreeViewEditing() As Boolean
    Get
      Return Me.b__TreeViewEditing
    End Get
    Set(ByVal value As Boolean)
      ' The setting is written only when the value changes. The constructor reads it back on the
      ' next open.
      If value <> Me.b__TreeViewEditing Then
        Me.b__TreeViewEditing = value
        p_WriteDocSetting(Me.m__Document, "EditFromTreeview", Me.b__TreeViewEditing, B_DefTreeViewEditing)
      End If
    End Set
  End Property
  Private b__TreeViewEditing As Boolean = False

  '------------------------------------------------------------------------------
  '                       HideCompletedTasks
  '------------------------------------------------------------------------------
  Friend Property HideCompletedTasks() As Boolean
    Get
      Return Me.b__HideCompletedTasks
    End Get
    Set(ByVal value As Boolean)
      ' The setting is written only when the value changes. HideCompletedTasks is passed to every
      ' clsTopicWrapper built afterwards.
      If value <> Me.b__HideCompletedTasks Then
        Me.b__HideCompletedTasks = value
        p_WriteDocSetting(Me.m__Document, "HideCompletedTasks", Me.b__HideCompletedTasks, B_DefHideCompletedTasks)
      End If
    End Set
  End Property
  Private b__HideCompletedTasks As Boolean = False

  '------------------------------------------------------------------------------
  '                       TreeView
  '        User-friendly representation of ManagedMarkerSet active markers
  '------------------------------------------------------------------------------
  Friend ReadOnly Property TreeView() As TreeView
    Get
      Return Me.o__TreeView
    End Get
  End Property
  Private WithEvents o__TreeView As TreeView = Nothing

  '------------------------------------------------------------------------------
  '                      Configure
  '------------------------------------------------------------------------------
  ' Public method to reconfigure MarkerSettings and Markers.
  '------------------------------------------------------------------------------
  Friend Function Configure(ByVal e_ConfigMethod As enumMapConfigurationMethod, Optional ByVal m_Topic As Topic = Nothing) As Boolean

    Dim b_EventsWereEnabled As Boolean
    Dim b_OK As Boolean             ' Success of invoked method
    Dim b_WasAuto As Boolean        ' Changes of mode need to be deferred until Configure has returned.

    ' Whether called from the plug-in Settings dialogue, from the ActiveLegend
    ' popup menu or from a Terminal Topic map script.
    ' Prevent re-entrance while repainting MarkerSet or Settings dialogues (System messages can re-trigger)
    b_EventsWereEnabled = f_EnableIdleEvents(False)
    Select Case e_ConfigMethod
      Case enumMapConfigurationMethod.mcm_ActiveLegends
        b_OK = Utilities.o_ActiveLegends.ExportActiveLegends(m_Topic)
      Case enumMapConfigurationMethod.mcm_ConfigurationDialogue
        Dim o_frmConfig As frmConfig = Nothing
        o_frmConfig = New frmConfig(Me)
        b_OK = (o_frmConfig.ShowDialog() = DialogResult.OK)
        o_frmConfig.Dispose()
        o_frmConfig = Nothing
        If b_OK Then
          Me.UpdateGroupLegends()
        End If
    End Select
    ' This restores the caller's previous idle-event state rather than forcing events on, so
    ' nested calls leave an outer suspension intact.
    f_EnableIdleEvents(b_EventsWereEnabled)

    ' The Map is therefore now no longer 'Active', and must be completely re-activated.
    ' However, defer the changes until the end of the configuration process

    b_WasAuto = True
    ' b_WasAuto stays True when the dialog was cancelled or the map was in neither mode. It only
    ' reports the result of a mode restart that actually ran.
    If b_OK Then
      If Me.AutoMode Then
        ' Leaving active mode also clears auto mode through f_LeaveActiveMode.
        ' ChangeAutoMode(True) then sees a real change and rebuilds both modes from the new
        ' configuration. Without this step it would return early as a no-op.
        Me.ChangeActiveMode(False)
        b_WasAuto = Me.ChangeAutoMode(True)
      ElseIf Me.ActiveMode Then
        ' ChangeActiveMode(True) does nothing while the flag is already set, so the map is first
        ' deactivated to force a reload with the new configuration.
        Me.ChangeActiveMode(False)
        b_WasAuto = Me.ChangeActiveMode(True)
      End If
    End If
    Return b_WasAuto
  End Function

  '------------------------------------------------------------------------------
  '                      UpdateGroupLegends
  '------------------------------------------------------------------------------
  ' Either where Group Legends were previously visible on the map, or
  ' aspects are disabled, ensure that the Group Legends are updated.
  ' If Legends were previously visible, always leave visible on ActiveLegends
  ' unless the ActiveLegends were deleted.
  '------------------------------------------------------------------------------
  Friend Sub UpdateGroupLegends()

    Utilities.o_ActiveLegends.UpdateGroupLegends(Me.m__Document, True)

  End Sub

  '------------------------------------------------------------------------------
  '                      HasConfiguration
  '------------------------------------------------------------------------------
  ' Indicate map has marker configs and for provisioning an "Automarker 9" button
  ' on the ribbon of evry Document window.
  '------------------------------------------------------------------------------
  Friend Property HasConfiguration() As Boolean
    Get
      Return Me.o__ManagedMarkerSet.HasConfiguration
    End Get
    Set(ByVal value As Boolean)
      Me.o__ManagedMarkerSet.HasConfiguration = value
    End Set
  End Property

  '------------------------------------------------------------------------------
  '                      ActiveMode
  '------------------------------------------------------------------------------
  ' Active mode simply leaves an update of the targeted markers.
  ' It does not monitor the map for changes and dynamically updates the markers.
  '------------------------------------------------------------------------------
  Friend ReadOnly Property ActiveMode() As Boolean
    Get
      Return Me.b__ActiveMode
    End Get
  End Property
  Friend Function ChangeActiveMode(ByVal b_ActiveMode As Boolean) As Boolean

    Dim b_OK As Boolean

    b_OK = True
    ' A request for the current state does nothing and returns True.
    If b_ActiveMode <> Me.b__ActiveMode Then
      ' Mode changes from Active to InActive, and vice-versa

      ' Note that we must first ensure that the Map is configured sufficiently
      '   with regard to its MarkerSets before copy based on my.Application.ActiveWindow.

      If b_ActiveMode Then

        ' Create Markers according to copy of MarkerSet based on map
        b_ActiveMode = f_EnterActiveMode()
        ' A partial activation is undone by leaving active mode. This removes any markers already
        ' placed and resets both flags and the stored setting.
        If b_ActiveMode = False Then
          ' Map has not completed switch to active mode properly
          f_LeaveActiveMode()
        End If
        b_OK = b_ActiveMode
      Else

        ' Delete all markers according to copy of MarkerSet based on map
        b_OK = f_LeaveActiveMode()
      End If
    End If
    Return b_OK
  End Function
  '------------------------------------------------------------------------------
  '                      p_ActiveModeFlag
  '------------------------------------------------------------------------------
  ' One-line routine to clear or set the Active Mode flag.
  ' Just avoids repetition of the writing of the mode to the Deocument Settings.
  '------------------------------------------------------------------------------
  Private Sub p_ActiveModeFlag(ByVal b_ActiveMode As Boolean)

    ' Every change is written to the document settings, which the constructor reads back when the
    ' map is next opened.
    Me.b__ActiveMode = b_ActiveMode
    Me.b__ActiveModeEvents = b_ActiveMode
    p_WriteDocSetting(Me.m__Document, "ActiveMode", Me.b__ActiveMode, B_DefActiveMode)
  End Sub

  '------------------------------------------------------------------------------
  '                      f_EnterActiveMode
  '------------------------------------------------------------------------------
  ' HasUsableLicense tests whether the user has a current license.
  '------------------------------------------------------------------------------
  Private Function f_EnterActiveMode() As Boolean

    Dim b_OK As Boolean

    Try

      b_OK = False
      ' There are two licence checks: one before any state changes, and one once the managed
      ' marker count is known. The active flag is set between them. If the second check fails,
      ' b_OK stays False and ChangeActiveMode rolls back through f_LeaveActiveMode.
      If o_Options.License.HasUsableLicense(-1) Then

        ' Set flag for 'Active' state, enabling the appearance of Markers
        p_ActiveModeFlag(True)

        ' Set the flag indicating there have been no changes to the MarkerSettings
        ' potentially conflicting with the current Maps.
        Me.b__ConfigIsStale = False
        ' Update the visibility of controls on the HotList Pane.
        o_HotListPane.UpdateControls(False)
        ' Hot list entries refer to the previous configuration's markers, so they are cleared
        ' before the reload.
        Me.o__HotList.Clear()
        Me.o__HotList.ShowEmptyNodes = Me.b__TreeViewEditing

        ' Ensure Settings() class for Documents has loaded the doc settings,
        ' otherwise the first in Maps(m_Document).Settings.Managed will force
        ' the load, and the second one will be an empty list...
        Me.o__ManagedMarkerSet.LoadSettingsAndMarkers(True, True)

        ' The managed set must be loaded first, because ManagedCount is only meaningful after
        ' LoadSettingsAndMarkers.
        If o_Options.License.HasUsableLicense(Me.o__ManagedMarkerSet.ManagedCount) Then

          ' Checks that there are no obvious incompatibilties between the layout of settings.
          Me.o__AllMarkers.LoadSettingsAndMarkers(False, False)

          ' Where Markers are moved or replaced, tell users what has changed.
          p_CompatibilityCheck()
          ' RestartToFinish runs the whole update synchronously. Any result other than Finished
          ' counts as a failed activation.
          b_OK = (Me.o__ManagedMarkerSet.UpdateMarkers(clsMapMarkerSet.enumStepwiseControl.swc_RestartToFinish, True, Me.m__Document.CentralTopic) = clsMapMarkerSet.enumStepwiseProgress.swp_Finished)
        End If
        
        ' This runs even when the second licence check failed.
        p_ResetControlStripURIs()

      End If
    Catch ex As Exception
      p_HandleError("In clsMap.ActiveMode = True", "", ex)
      ' Only the field is cleared here. The persisted ActiveMode setting is rewritten when
      ' ChangeActiveMode rolls back through f_LeaveActiveMode.
      Me.b__ActiveMode = False
      b_OK = False
    End Try
    Return b_OK

  End Function
  '------------------------------------------------------------------------------
  '                      f_LeaveActiveMode
  '------------------------------------------------------------------------------
  ' Both SaveState of Settings() class, and map-sensitive context menu
  ' (UpdateRibbon), seaches the condition collection for Markers on the template
  ' page.  However, the condition will be allocated to the Document object for
  ' the associated map.
  '------------------------------------------------------------------------------
  Private Function f_LeaveActiveMode() As Boolean

    Dim b_OK As Boolean

    b_OK = True
    Try

      ' The walk-around that implements Atomation Markers requires
      ' that Automode is cleared before ActiveMode flag before RestoreState,
      ' otherwise the throttle of ignored events will prevent
      ' the removal of markers not in the ActiveLegends.  This will be 
      ' a particular problem with LEGENDS DISABLED
      ChangeAutoMode(False)
      ' This also clears b__ActiveModeEvents, so NotifyTopicChange stops tracking deletions before
      ' the markers are removed.
      p_ActiveModeFlag(False)

      Me.b__ConfigIsStale = False
      ' Update the visibility of controls on the HotList Pane.
      o_HotListPane.UpdateControls(False)

      ' Purge the memory contents of the legacy hotlist
      o_HotListPane.UpdateHotList()
      ' Markers are removed only after both mode flags are cleared, so the removals are not picked
      ' up as changes.
      Me.o__ManagedMarkerSet.RemoveAllMarkers(Me.m__Document)

    Catch ex As Exception

      p_HandleError("In clsMap.p_LeaveActiveMode()", "", ex)
      b_OK = False

    End Try
    Return b_OK

  End Function

  '------------------------------------------------------------------------------
  '                      AutoMode
  '------------------------------------------------------------------------------
  ' Automap mode corresponds to a flag to indicate whether this map is 
  ' dynamically updating.
  '------------------------------------------------------------------------------
  Friend ReadOnly Property AutoMode() As Boolean
    Get
      Return Me.b__AutoMode
    End Get
  End Property
  Friend Function ChangeAutoMode(ByVal b_AutoMode As Boolean) As Boolean

    Dim b_OK As Boolean
    Dim b_WasActive As Boolean

    b_OK = True
    If b_AutoMode <> Me.b__AutoMode Then

      ' Mode changes from Active to InActive, and vice-versa


      If b_AutoMode Then

        ' Dynamically recalculate markers accorind to changes to underlying Topics
        ' Mode can only be set if Map is Active
        ' MARKERMAPPING: 20070407-20070409
        b_WasActive = Me.ActiveMode
        ' Auto mode requires active mode, so this switches the map to active first. When the map
        ' was not active, f_EnterActiveMode has just run a full update. When it was already
        ' active, this call is a no-op and the update is done below.
        b_OK = Me.ChangeActiveMode(True)
        ' Whether called from the plug-in Settings dialogue, from the ActiveLegend
        ' popup menu or from a Terminal Topic map script.

        If Me.b__ActiveMode Then

          If o_Options.License.HasUsableLicense(-1) Then

            ' User has selected 'Automarkers' runtime mode.
            ' With MM9 ActiveLegends, initialise the map markers from the trigger.
            If b_WasActive Then
              ' This applies only to a map that was already active, because its markers were not
              ' refreshed by the call above.
              Me.f_Update(True)
            End If
            ' Both the call above and f_Update leave active mode when the licence fails or the
            ' update aborts, so this is rechecked before auto mode is set.
            If Me.ActiveMode Then

              p_AutoModeFlag(True)

              ' Update the visibility of controls on the HotList Pane.
              o_HotListPane.UpdateControls(False)

              ' Mode changes from Inactive to Active, and vice-versa
              ' MARK_R9: Hotlist is MM-specific.
              p_EnterAutoMode()

            End If
          End If
        End If

      ElseIf Me.b__ActiveMode Then

        ' Clearing auto mode only acts while the map is still active. f_LeaveActiveMode relies on
        ' this by calling ChangeAutoMode(False) before it clears the active flag. If auto is
        ' requested off on a map that is already inactive, the flag is left unchanged.
        p_LeaveAutoMode()
        p_AutoModeFlag(False)

        ' Update the visibility of controls on the HotList Pane.
        o_HotListPane.UpdateControls(False)

      End If
    End If
    ' This reports only the activation result; switching auto mode off always returns True.
    Return b_OK
  End Function
  '------------------------------------------------------------------------------
  '                      p_AutoModeFlag
  '------------------------------------------------------------------------------
  ' One-line routine to clear or set the Auto Mode flag.
  ' Just avoids repetition of the writing of the mode to the Deocument Settings.
  '------------------------------------------------------------------------------
  Private Sub p_AutoModeFlag(ByVal b_AutoMode As Boolean)

    Me.b__AutoMode = b_AutoMode
    p_WriteDocSetting(Me.m__Document, "AutoMode", Me.b__AutoMode, B_DefAutoMode)

  End Sub

  '------------------------------------------------------------------------------
  '                      p_EnterAutoMode
  '------------------------------------------------------------------------------
  ' Note that in order to coordinate the building of the hotlist, and check that
  ' config is not stale, we must Update() immediately.  The assumption is that 
  ' the map is currently non-stale, and a reload is unnecessary.
  '------------------------------------------------------------------------------
  Private Sub p_EnterAutoMode()

    ' Events are enabled before RunUpdate. On its first pass the change pool is empty, so it only
    ' records the central topic when none is held.
    Me.b__AutoModeEvents = True
    Me.b__AllTopicsChanged = False
    Me.RunUpdate()

  End Sub
  '------------------------------------------------------------------------------
  '                      p_LeaveAutoMode
  '------------------------------------------------------------------------------
  ' Prevent local updates through Idle events.
  '------------------------------------------------------------------------------
  Private Sub p_LeaveAutoMode()

    Me.b__AutoModeEvents = False
    Me.b__AllTopicsChanged = False
    ' Pending changes are discarded. The next entry into auto mode starts from a clean pool.
    Me.o__ChangePool.RemoveAll()

    ' Need not complete an atomic update of this map (e.g all markers).
    ' Next time, defer to the next available CPU cycle.
    If Me.b__UpdateInProgress Then

      ' The flag is cleared first, and ContinueToFinish then completes the stepwise update that
      ' was in progress synchronously instead of leaving it half done.
      Me.b__UpdateInProgress = False
      If Me.o__ManagedMarkerSet.UpdateMarkers(clsMapMarkerSet.enumStepwiseControl.swc_ContinueToFinish, False, Nothing) = clsMapMarkerSet.enumStepwiseProgress.swp_Aborted Then

        ' Too many Markers to calculate at one time by licence restrictions.
        ' Legend has already been formed.  
        ' Could use error handler to signal the end of the mode, but the
        ' primary reason for the clsMap object to think it's in automode is
        ' because of the toggle through p_SelectionChange
        Me.ChangeActiveMode(False)
      End If
    End If

    ' The rate returns to slow and the filter cache is emptied, since filtering is no longer
    ' tracked outside auto mode.
    Me.UpdateRate = N_SlowUpdateRate
    Me.o__FilteredCache.RemoveAll()

  End Sub

  '------------------------------------------------------------------------------
  '                      ConfigIsStale
  '------------------------------------------------------------------------------
  ' For documents without a permanent legend, need a means of storing 
  ' See also HasConfiguration property which indicates that a map has been
  ' configured in the past, but ignores recent changes to MarkerSettings which
  ' may make it stale.
  '------------------------------------------------------------------------------
  Friend Property ConfigIsStale() As Boolean
    Get
      Return Me.b__ConfigIsStale
    End Get
    Set(ByVal value As Boolean)
      Me.b__ConfigIsStale = value
    End Set
  End Property

  '------------------------------------------------------------------------------
  '                      p_CompatibilityCheck
  '------------------------------------------------------------------------------
  ' Check whether the layout of behavioural markers has been changed manually.
  '------------------------------------------------------------------------------
  Private Sub p_CompatibilityCheck()

    Dim e_Behaviour As enumManagedBehaviour
    Dim e_MarkerGroupType As MmMapMarkerGroupType
    Dim s_Message As String
    Dim i_GroupIndex As Integer

    s_Message = ""
    i_GroupIndex = 0
    ' Only the first behavioural group with one of these four behaviours is reported, because of
    ' the Exit For below.
    For i_GroupIndex = 0 To (Me.o__ManagedMarkerSet.Count - 1)
      e_MarkerGroupType = Me.o__ManagedMarkerSet(i_GroupIndex).Type
      If e_MarkerGroupType = MmMapMarkerGroupType.mmMapMarkerGroupTypeTextMarker Then

        e_Behaviour = Me.o__ManagedMarkerSet(i_GroupIndex).Behaviour
        If e_Behaviour = enumManagedBehaviour.mgb_Averaging Or _
           e_Behaviour = enumManagedBehaviour.mgb_Combining Or _
           e_Behaviour = enumManagedBehaviour.mgb_OrderForwards Or _
           e_Behaviour = enumManagedBehaviour.mgb_OrderReverse Then

          s_Message = f_GetMessage(72, Me.o__ManagedMarkerSet(i_GroupIndex).TypeAsString, _
                                                Me.o__ManagedMarkerSet(i_GroupIndex).Name, _
                                                f_BehaviourToString(e_Behaviour))

          p_Trace(clsTracePane.enumTraceLevel.trl_Normal, s_Message)
          Exit For
        End If
      End If
    Next

    If s_Message.Length > 0 Then
      ' The message is always traced. The dialog appears only when compatibility warnings are
      ' enabled.
      If Utilities.o_Options.CompatibilityWarnings Then
        Utilities.o_frmCompatibility.BodyText = s_Message
        Utilities.o_frmCompatibility.ShowDialog()
      End If
    End If

  End Sub

  '------------------------------------------------------------------------------
  '                      UpdateRate
  '------------------------------------------------------------------------------
  Friend Property UpdateRate() As Integer
    Get
      Return Me.i__UpdateRate
    End Get
    Set(ByVal value As Integer)
      Me.i__UpdateRate = value
    End Set
  End Property

  '------------------------------------------------------------------------------
  '                      Update
  '------------------------------------------------------------------------------
  ' Prepares the legends, but does not update the markers.
  ' Workaround offered for MM9: Update map legend only. Do not automatically
  ' activate the markers on the map.
  '------------------------------------------------------------------------------
  Friend Function Update(ByVal b_ReloadMarkerSets As Boolean) As Boolean

    Dim b_OK As Boolean

    b_OK = False
    ' An inactive map is just activated. f_EnterActiveMode always reloads and fully updates, so
    ' b_ReloadMarkerSets is not used on this path.
    If Not Me.b__ActiveMode Then

      ' If there is a legend, ChangeActivemode(true) corresponds to RefreshLegends().
      b_OK = Me.ChangeActiveMode(True)

    ElseIf Me.b__AutoMode Then

      ' Start by NOT dynamically updating (see below)
      Me.p_LeaveAutoMode()
      ' Auto mode is suspended around the synchronous update, so idle-time stepping cannot
      ' interleave with it. Any stepwise update in progress was completed by p_LeaveAutoMode.
      b_OK = Me.f_Update(b_ReloadMarkerSets)

      ' MARKERMAPPING: 20070407-20070409
      ' In order to sort out hotlist, do update synchronously
      ' see AutoPilot.  DeferUpdate instead increments a counter SlowUpdates by 1.
      ' p_Update with AutoMode toggles in and out to restart the timing cycle.

      ' Dynamically recalculate markers according to changes to underlying Topics
      If Me.ActiveMode Then
        ' The map may have left active mode during f_Update, in which case auto mode stays off.
        Me.p_EnterAutoMode()
      End If

    Else
      b_OK = Me.f_Update(b_ReloadMarkerSets)
    End If
    Return b_OK
  End Function
  Friend Function f_Update(ByVal b_ReloadMarkerSets As Boolean) As Boolean

    Dim b_OK As Boolean

    ' if this function is called, trust that Active mode exists

    ' The Settings for the Map object are stored in the corresponding Document
    ' property, and dynamic events saved in the Markers' Conditions.
    ' This is because the cached markerset sits permanently on the Maps class.

    If b_ReloadMarkerSets Then
      ' The reload must precede the licence check, which uses the reloaded ManagedCount.
      Me.o__ManagedMarkerSet.LoadSettingsAndMarkers(True, True)
    End If
    If o_Options.License.HasUsableLicense(Me.o__ManagedMarkerSet.ManagedCount) Then

      b_OK = True

      ' The full marker set is reloaded only after the licence check passes.
      If b_ReloadMarkerSets Then
        Me.o__AllMarkers.LoadSettingsAndMarkers(False, False)
      End If

      ' Ensure that maps are active BEFORE turning CustomCommand into CustomIcon

      If Me.o__ManagedMarkerSet.UpdateMarkers(clsMapMarkerSet.enumStepwiseControl.swc_RestartToFinish, False, Me.m__Document.CentralTopic) <> clsMapMarkerSet.enumStepwiseProgress.swp_Finished Then

        ' Too many Markers to calculate at one time by licence restrictions.
        ' Legend has already been formed.  
        ' Could use error handler to signal the end of the mode, but the
        ' primary reason for the clsMap object to think it's in automode is
        ' because of the toggle through p_SelectionChange
        Me.ChangeActiveMode(False)

      End If

    Else

      b_OK = False
      ' A licence failure drops active mode. An unfinished update also leaves active mode but
      ' still returns True.
      Me.ChangeActiveMode(False)

    End If
    Return b_OK
  End Function

  '------------------------------------------------------------------------------
  '                      RunUpdate
  '------------------------------------------------------------------------------
  ' Whether Update happens synchronously or asynchronously depends on 
  ' whether response by the user is required: ChangeAutoMode(True) should
  ' cause an immediate and interactive call to f_Update() to initialise the
  ' Markers in the UpdateMarkers()
  '------------------------------------------------------------------------------
  Friend Sub RunUpdate()

    Dim e_Response As clsMapMarkerSet.enumStepwiseProgress
    Dim i_ProgressCountdown As Integer
    Dim o_CentralTopic As Topic

    ' WINDOWACTIVATE: About to set to AutoMode apps, trigger an update
    If Me.b__ActiveMode Then

      ' Any changes to the marker configurations must be encoded now.
      ' If automode is active then mark map immediately as stale.
      ' If changes are made subsequently, they cannot be saved like hotlist to
      ' a permanent legend as in r9.
      If Me.o__AllMarkers.IsEdited Then

        ' ConfigIsStale is only ever set here, never cleared. Only entering or leaving active mode
        ' resets it.
        Me.ConfigIsStale = True
      End If

      ' ONIDLE checks whether Automode should be changed, at this point ONLY
      ' if the map is already active
      If Me.b__AutoModeEvents Then

        ' There are three states. Pending changes start a partial update. No pending changes lead
        ' to a check for a new central topic. An update already in progress advances by a few
        ' markers per call.
        If Not Me.b__UpdateInProgress Then

          If Me.o__ChangePool.Count > 0 Then

            ' Ancestors of each changed topic are queued before the update starts, so markers on
            ' parent topics that depend on their children are recomputed too.
            Me.ExpandChangePool()
            ' Assume that the terminal case is a core Topic
            ' Update markers and topics associated with changes to the General topics
            Me.b__UpdateInProgress = True
            ' swc_Restart only begins the stepwise update. b__UpdateInProgress is set first so
            ' that later RunUpdate calls continue it with swc_Continue instead of restarting.
            Me.o__ManagedMarkerSet.UpdateMarkers(clsMapMarkerSet.enumStepwiseControl.swc_Restart, False, f_GetCentralTopic(Me.m__Document))

          Else ' Me.o__ChangePool.Count > 0

            ' Check for changes to the Centraltopic

            If Not Me.o__ManagedMarkerSet.IncludeFiltered(False) Then


              o_CentralTopic = f_GetCentralTopic(Me.m__Document)
              If Not o_CentralTopic Is Nothing Then

                ' The first central topic seen is only recorded. A later, different one triggers
                ' the full rebuild below.
                If Me.m__CentralTopic Is Nothing Then

                  ' First time
                  Me.m__CentralTopic = o_CentralTopic

                ElseIf Not Me.m__CentralTopic Is o_CentralTopic Then

                  Me.m__CentralTopic = o_CentralTopic

                  ' Rebuild the hotlist whenever the center topic is changed.
                  Me.o__HotList.Orphan(N_NoIndex, N_NoIndex, Nothing)
                  ' While set, ContainsChangedTopic answers True for every topic, so the whole map
                  ' is recomputed. It is cleared when the update finishes or aborts.
                  Me.b__AllTopicsChanged = True

                  Me.b__UpdateInProgress = True
                  ' A full rebuild would take many idle cycles at the slow rate of 3, so 99
                  ' markers are stepped per call until it finishes.
                  Me.UpdateRate = N_FastUpdateRate
                  Me.o__ManagedMarkerSet.UpdateMarkers(clsMapMarkerSet.enumStepwiseControl.swc_Restart, False, o_CentralTopic)

                End If
              End If
              o_CentralTopic = Nothing

            End If 'Markerset.IncludeFiltered

          End If 'Me.o__ChangePool.Count > 0

        Else ' Update in progress


          ' Update the targets in the MarkerSets

          ' Only update the next marker every N invocations of UpdateMarkers()
          '   This is to ensure that the system isn't bogged down for very 
          '   large empty maps (.e.g. in templates, help).
          ' Perform update synchronously, starting with the smallest layer (Group, Marker) 
          ' before continuing with the largest layer (Topic) at the end of every cycle.
          i_ProgressCountdown = Me.UpdateRate

          ' Each call advances at most UpdateRate markers that report Changed. That is 3 per call
          ' normally, and 99 per call after a central-topic change or an unfilter. Responses other
          ' than the three handled below neither count down nor exit, so stepping continues until
          ' Changed runs out, Finished or Aborted.
          Do

            ' p_UpdateMarkers(enumStepwiseControl.swc_Continue) iterates through one Marker
            ' in the MarkerSettings.  Update up to i_ProgressCountdown Markers before pausing.
            ' The progress counter represents the no. of timer intervals before the MapMarkerSet
            ' returns a value of Finished or Aborted.
            e_Response = Me.o__ManagedMarkerSet.UpdateMarkers(clsMapMarkerSet.enumStepwiseControl.swc_Continue, False, Nothing)
            If f_WatchFlag(clsTracePane.enumWatchFlags.twf_MapUpdates) Then
              p_Trace(clsTracePane.enumTraceLevel.trl_Debug, f_Format("clsMap{%1%}.RunUpdate() Progress=%2%", Me.m__Document.Name, e_Response.ToString))
            End If

            Select Case e_Response

              Case clsMapMarkerSet.enumStepwiseProgress.swp_Changed
                i_ProgressCountdown -= 1
                If i_ProgressCountdown <= 0 Then
                  Exit Do
                End If
              Case clsMapMarkerSet.enumStepwiseProgress.swp_Finished
                ' This ends the update cycle. The next call goes back to checking the change pool,
                ' and ContainsChangedTopic stops treating every topic as changed.
                Me.b__UpdateInProgress = False
                Me.b__AllTopicsChanged = False
                Me.UpdateRate = N_SlowUpdateRate
                Exit Do

              Case clsMapMarkerSet.enumStepwiseProgress.swp_Aborted
                Me.b__UpdateInProgress = False
                Me.b__AllTopicsChanged = False
                Me.UpdateRate = N_SlowUpdateRate
                ' An aborted update ends active mode, which also clears auto mode and removes the
                ' managed markers.
                Me.ChangeActiveMode(False)
                ' Too many Markers to calculate at one time by licence restrictions.
                ' Legend has already been formed.  
                ' Could use error handler to signal the end of the mode, but the
                ' primary reason for the clsMap object to think it's in automode is
                ' because of the toggle through p_SelectionChange
                Exit Do

            End Select

          Loop

        End If 'Me.b__UpdateInProgress

      End If 'Me.b__AutoModeEvents

    End If

  End Sub

  '------------------------------------------------------------------------------
  '                      NotifySelectionChange
  '------------------------------------------------------------------------------
  ' Accumulate the selection change events in a pool.
  ' Store the parent of each object in a corresponding pool.
  ' Discard where the parent of an object in the selection is included in the
  ' selection.
  '------------------------------------------------------------------------------
  Friend Sub NotifySelectionChange()

    Dim o_Object As DocumentObject  ' Selected objects on the map
    Dim o_Topic As Topic            ' Parent topic of selected object
    Dim o_TopicB As Topic           ' Parent topic of selected object
    Dim o_Boundary As Boundary
    Dim o_Relationship As Relationship

    ' Parents are recorded at selection time because a deleted object can no longer be asked for
    ' its parent. The deletion handlers read them back from o__ParentPool.
    For Each o_Object In m__Document.Selection

      Select Case o_Object.Type
        Case MmDocumentObjectType.mmDocumentObjectTopic ' Watch out for the central topic

          ' The central topic has no parent topic and is skipped by the Nothing check below.
          Dim o_Child As Topic = o_Object

          ' Objects with no parent topic are not recorded, so their deletion queues no parent
          ' update.
          o_Topic = f_GetParentTopic(o_Child)

          If Not o_Topic Is Nothing Then

            o__ParentPool.Add(Nothing, o_Child, o_Topic, Nothing)
            o_Topic = Nothing
          End If

          o_Child = Nothing

        Case MmDocumentObjectType.mmDocumentObjectBoundary

          ' N.B. Boundary cannot be a CentralTopic
          o_Boundary = CType(o_Object, Boundary)
          o__ParentPool.Add(o_Object, Nothing, o_Boundary.Topic, Nothing)
          o_Boundary = Nothing

        Case MmDocumentObjectType.mmDocumentObjectRelationship

          o_Relationship = o_Object

          ' N.B. Relationship cannot be a CentralTopic
          o_Topic = Nothing
          o_TopicB = Nothing
          ' Only endpoints that are topics are kept. A relationship with no topic endpoint is not
          ' recorded at all.
          If f_ObjectToDocumentObject(o_Relationship.ConnectedObject1).Type = MmDocumentObjectType.mmDocumentObjectTopic Then
            o_Topic = o_Relationship.ConnectedObject1
          End If
          If f_ObjectToDocumentObject(o_Relationship.ConnectedObject2).Type = MmDocumentObjectType.mmDocumentObjectTopic Then
            o_TopicB = o_Relationship.ConnectedObject2
          End If

          ' For now, only back up if at least one of the Topic references is to a primary topic.
          If Not (o_Topic Is Nothing) Or Not (o_TopicB Is Nothing) Then

            o__ParentPool.Add(o_Object, Nothing, o_Topic, o_TopicB)
            o_Topic = Nothing
            o_TopicB = Nothing

          End If
          o_Relationship = Nothing

      End Select
      
    Next

  End Sub

  '------------------------------------------------------------------------------
  '                      NotifyObjectChange
  '------------------------------------------------------------------------------
  ' Delegate further evaluations to the NotifyTopicChange sub
  '------------------------------------------------------------------------------
  Friend Sub NotifyObjectChange(ByVal m_DocumentObject As DocumentObject, _
                                ByVal e_Change As Events.enumTopicChangeNotifications)

    Dim o_Topic As Topic
    Dim o_TopicB As Topic
    Dim o_Relationship As Relationship

    If Me.b__IsValidMap Then

      Select Case m_DocumentObject.Type

        Case MmDocumentObjectType.mmDocumentObjectBoundary

          ' Check which branch of the TopicPool has been invalidated.
          ' -- Add, Delete: Core Topic      A                            tce_Change
          ' -- After Modify: Core Topic    BeforeModified, AfterModified tce_BeforeChange, tce_AfterChange
          o_Topic = Nothing
          Select Case e_Change
            Case Events.enumTopicChangeNotifications.tce_Added _
               , Events.enumTopicChangeNotifications.tce_AfterModified

              o_Topic = CType(m_DocumentObject, Boundary).Topic
            Case Events.enumTopicChangeNotifications.tce_Deleted
              ' A deleted boundary can no longer report its topic, so the topic recorded when the
              ' boundary was selected is used. A boundary that was never selected notifies no
              ' topic.
              o_Topic = Me.o__ParentPool.SecondaryTopicA(m_DocumentObject)
              Me.o__ParentPool.Remove(m_DocumentObject)
          End Select

          If Not o_Topic Is Nothing Then

            ' The boundary change is replayed as a modify pair on its topic, so the filter cache
            ' and change-pool rules in NotifyTopicChange apply unchanged.
            Me.NotifyTopicChange(o_Topic, Events.enumTopicChangeNotifications.tce_BeforeModified)
            Me.NotifyTopicChange(o_Topic, Events.enumTopicChangeNotifications.tce_AfterModified)

            o_Topic = Nothing
          End If

        Case MmDocumentObjectType.mmDocumentObjectRelationship

          o_Topic = Nothing
          o_TopicB = Nothing
          Select Case e_Change
            Case Events.enumTopicChangeNotifications.tce_Added, _
                 Events.enumTopicChangeNotifications.tce_AfterModified

              o_Relationship = m_DocumentObject
              ' N.B. Relationship cannot be a Central Topic
              If f_ObjectToDocumentObject(o_Relationship.ConnectedObject1).Type = MmDocumentObjectType.mmDocumentObjectTopic Then
                o_Topic = o_Relationship.ConnectedObject1
              End If
              If f_ObjectToDocumentObject(o_Relationship.ConnectedObject2).Type = MmDocumentObjectType.mmDocumentObjectTopic Then
                o_TopicB = o_Relationship.ConnectedObject2
              End If
              o_Relationship = Nothing
            Case Events.enumTopicChangeNotifications.tce_Deleted

              ' Check which branch of the TopicPool has been invalidated.
              ' -- Add, Delete: Core Topic      A             tc_ChangeTopic
              ' -- After Modify: Core Topics A and B      BeforeModified, Topic AfterModified tc_BeforeChange, tce_AfterChange

              o_Topic = Me.o__ParentPool.SecondaryTopicA(m_DocumentObject)
              ' Both ends of a deleted relationship come from the pool entry written at selection
              ' time, and the entry is removed so the pool does not keep stale objects.
              o_TopicB = Me.o__ParentPool.SecondaryTopicB(m_DocumentObject)
              Me.o__ParentPool.Remove(m_DocumentObject)

          End Select

          If Not o_Topic Is Nothing Then

            Me.NotifyTopicChange(o_Topic, Events.enumTopicChangeNotifications.tce_BeforeModified)
            Me.NotifyTopicChange(o_Topic, Events.enumTopicChangeNotifications.tce_AfterModified)
            o_Topic = Nothing

          End If

          If Not o_TopicB Is Nothing Then

            Me.NotifyTopicChange(o_TopicB, Events.enumTopicChangeNotifications.tce_BeforeModified)
            Me.NotifyTopicChange(o_TopicB, Events.enumTopicChangeNotifications.tce_AfterModified)

            o_TopicB = Nothing

          End If
      End Select
    End If
  End Sub

  '------------------------------------------------------------------------------
  '                      NotifyTopicChange
  '------------------------------------------------------------------------------
  ' Delegate further evaluations to Core (markers.run) code,
  ' passing over the notice only after the WithEvents statement
  ' has returned.
  '------------------------------------------------------------------------------
  Friend Sub NotifyTopicChange(ByVal m_Topic As Topic, _
                               ByVal e_Change As Events.enumTopicChangeNotifications)

    Dim o_DocumentObject As DocumentObject
    Dim o_Topic As Topic

    If Me.b__IsValidMap Then

      ' The topic is used as a DocumentObject key, matching how entries are added to and removed
      ' from both pools.
      o_DocumentObject = m_Topic

      Select Case e_Change

        Case Events.enumTopicChangeNotifications.tce_Deleted

          ' Need to ensure that Markers and Legend no longer refer to Topics
          ' are deleted, otherwise errors can occur if later they need to
          ' be used.
          If Me.b__ActiveModeEvents Then

            ' In order to handle du-plicates, firstly remove the master from the pool.
            Me.o__ChangePool.Remove(o_DocumentObject)
            ' Deletions are handled whenever active-mode events are on, even without auto mode.
            ' The hot list and pools must not keep references to a topic that no longer exists.
            Me.o__HotList.Orphan(N_NoIndex, N_NoIndex, m_Topic)
            If Me.o__ParentPool.ContainsPrimary(o_DocumentObject) Then
              o_Topic = Me.o__ParentPool.SecondaryTopicA(o_DocumentObject)
              ' The deleted topic's parent is queued so markers depending on its children are
              ' recomputed. This happens only when the parent is in scope.
              If f_IsTopicInScope(o_Topic) Then

                ' If this simply means that that Topic has been deleted,
                ' the first layer of core content will remove the markers
                Me.o__ChangePool.Add(Nothing, o_Topic, Nothing, Nothing)

                ' Then need to back up relationship and ensure that 
                ' the relationship stored in the pool
                ' Add/Delete: event needs to be invoked manually by deleting
                ' from the pool that holds the Topic for safe-keeping.
              End If
              o_Topic = Nothing
              Me.o__ParentPool.Remove(o_DocumentObject)
            End If

            ' Also need to remove from cache in case it gets resurected
            '   after markers removed during unfilter
            Me.o__FilteredCache.Remove(m_Topic)

          End If


        ' MARKERMAPPING: 20070407-20070409

        Case Events.enumTopicChangeNotifications.tce_Added

          If Me.b__AutoModeEvents Then

            If f_IsTopicInScope(m_Topic) Then

              Me.o__ChangePool.Add(o_DocumentObject, Nothing, Nothing, Nothing)

            End If
          End If

        Case Events.enumTopicChangeNotifications.tce_BeforeModified

          ' MARKERMAPPING: 20070407-20070409
          ' All updates to the added code to monitor markers suspended during Active mode
          ' (including filtering). MapMarkersPasteBuffer
          If Me.b__AutoModeEvents Then

            ' This keeps a snapshot of the filtered state before the edit, which AfterModified
            ' compares against.
            If m_Topic.Filtered Then
              ' Keep a record of the filtered topics prior to being modified
              Me.o__FilteredCache.Add(m_Topic)
            Else
              ' Ensure that topic has not been inadvertently added to cache
              Me.o__FilteredCache.Remove(m_Topic)
            End If
          End If

        Case Events.enumTopicChangeNotifications.tce_AfterModified

          ' MARKERMAPPING: 20070407-20070409


          If Me.b__AutoModeEvents Then

            ' When filtered topics are included, filtering is irrelevant and every in-scope
            ' modification is queued.
            If Me.o__ManagedMarkerSet.IncludeFiltered(False) Then

              If f_IsTopicInScope(m_Topic) Then

                ' Follow up a modification to the topic
                Me.o__ChangePool.Add(o_DocumentObject, Nothing, Nothing, Nothing)
              End If

            ElseIf m_Topic.Filtered Then

              ' Topic has been filtered during a modification event
              '   In MM8, the BeforeModified event raised before the filtering
              '   Correspondingly, during the MM9 AfterModified event, the Topic 
              '   may already be filtered and no longer accessible.
              If Not Me.o__FilteredCache.Contains(m_Topic) Then

                ' n.b. events do not fire for topics during filtering,
                '   so markers not removed until a later event.
                Me.o__FilteredCache.Add(m_Topic)
                ' A topic already filtered before the edit was cached at BeforeModified and is
                ' skipped, so a tree is pruned only by the edit that filters it.
                Me.p_FilterTree(m_Topic, True)
              End If

            ElseIf Me.o__FilteredCache.Contains(m_Topic) Then
              ' n.b. events do not fire for topics during unfiltering.  
              '   Markers not added until a subsequent event, so topic not
              '   added back to cache until deferring ExpandFilter
              Me.o__FilteredCache.Remove(m_Topic)
              ' The descendants of an unfiltered tree raise no events of their own, so the whole
              ' tree is queued here.
              p_UnFilterTree(m_Topic, True)

              ' Rebuild the hotlist at the fast update rate.
              Me.UpdateRate = N_FastUpdateRate

            ElseIf f_IsTopicInScope(m_Topic) Then

              ' This is the ordinary modification of a visible topic.
              Me.o__ChangePool.Add(o_DocumentObject, Nothing, Nothing, Nothing)

            End If
          End If
      End Select
      o_DocumentObject = Nothing
    End If 'Me.b__IsValidMap
  End Sub

  '------------------------------------------------------------------------------
  '                      FILTER EVENT OVERLOADED
  '------------------------------------------------------------------------------
  ' MM8 Literal: NO FILTERING WHILST IN AUTO MODE.
  ' FILTER EVENT IN MM9 LIES HOLLOW
  ' Recursively remove markers and hotlist items associated with topics and 
  '   subtopics.
  ' Note that we must use a stack here rather than just depending on the
  '   'ChangeTopic' event because the event may have successfully removed
  '   the primary topic (example: by deletion of a relationship connectin two
  '   Floating topics), but the secondary containing the marker is the child of 
  '   the hidden Floating Topic, and hence invisible to any subsequent scans of
  '   MindObjects on the map.  
  ' The filter method receives no notification during an external marker scan
  '
  ' Other solution
  ' 20070528
  ' When collapsing filtering back to Hotlist, create filter buffer and back up
  '   the immediate parent(s) of the filtered text.  Attempt to back up Markerset
  '   plus (HotList) Topic
  '   n.b. the central topic is non-filterable.
  ' Alternate solution:
  '   Back up parent of every topic removed (centraltopic is never removed)
  '   should remove duplicates automatically.
  '   Also, markers attached to _orphaned_ descendants are also implicitly removed
  '     when the orphans resurface following the expansion of the hidden parent.
  '   However, the CollapseFilter method places the filter but does not at present
  '     prevent any subsequent markers being put back on the map.
  ' Actual solution:
  '   Scan markers on subsequent idletimer event.
  '20070604-20070528-20070509-20070407-20070409
  '------------------------------------------------------------------------------
  Private Sub p_FilterTree(ByVal m_Topic As Topic, ByVal b_IsTreeRoot As Boolean)

    Dim o_Topic As Topic
    Dim o_SubTopic As Topic

    If Me.b__IsValidMap Then

      ' Each filtered topic leaves the change pool and the hot list, so no marker work is done on
      ' hidden topics.
      Me.o__ChangePool.Remove(m_Topic)
      Me.o__HotList.Orphan(N_NoIndex, N_NoIndex, m_Topic)

      ' Only the root queues its nearest unfiltered ancestor. Queuing it per descendant would only
      ' repeat the same topic.
      If b_IsTreeRoot Then

        ' But only if I can find the parent topic or boundary of the filtering boundary.
        ' If there is an external Map or Boundary marker that targets
        ' The root of the filtered tree, attach the marker input to the next
        ' unfiltered topic in the hierarchy.
        ' n.b. will cause SetMarkers to run twice on the parent topic of the filtering
        ' Boundary or SubMap, but that will Silently fail the second time in GetMarkers.
        Me.o__ChangePool.Add(Nothing, f_GetUnfilteredParentTopic(m_Topic), Nothing, Nothing)

      End If

      ' Recursion depth equals the depth of the filtered subtree.
      For Each o_SubTopic In m_Topic.SubTopics(True)
        p_FilterTree(o_SubTopic, False)
      Next

      ' Callouts are skipped on the central topic, here and in p_UnFilterTree.
      If Not m_Topic.IsCentralTopic Then
        For Each o_SubTopic In m_Topic.CalloutTopics(True)
          p_FilterTree(o_SubTopic, False)
        Next
      End If

      o_Topic = Nothing

    End If

  End Sub

  '------------------------------------------------------------------------------
  '                      UNFILTER EVENT OVERLOADED
  '------------------------------------------------------------------------------
  ' Bug in MM9: The topics below a filtered tree are not notified once the 
  ' filtered tree has an unfiltered root.  Events for the children of the 
  ' formerly filtered tree still referenced as "filtered."
  '------------------------------------------------------------------------------
  Private Sub p_UnFilterTree(ByVal m_Topic As Topic, ByVal b_IsTreeRoot As Boolean)

    ' 2 versions of MM8 MarkersII p_UnfilterTree:
    ' (a) mark the filtered tree for update
    ' (b) backup the filtered root, mark the tree for update.
    Dim o_Topic As Topic
    Dim o_SubTopic As Topic

    If Me.b__IsValidMap Then

      ' Every topic of the unfiltered tree is queued, not just the root.
      Me.o__ChangePool.Add(Nothing, m_Topic, Nothing, Nothing)

      For Each o_SubTopic In m_Topic.SubTopics(True)

        p_UnFilterTree(o_SubTopic, False)

      Next

      ' Tree should also re-assign below callout Topics below, but callout is a MM8 Literal
      If Not m_Topic.IsCentralTopic Then
        For Each o_SubTopic In m_Topic.CalloutTopics(True)

          p_UnFilterTree(o_SubTopic, False)

        Next
      End If

      o_Topic = Nothing

    End If

  End Sub

  '------------------------------------------------------------------------------
  '                      Expand the change pool.
  '------------------------------------------------------------------------------
  ' Self-referring routine to back up the parent of a topic suspected of being
  '   altered.
  '------------------------------------------------------------------------------
  Friend Sub ExpandChangePool()

    Dim o_Topic() As Topic = Nothing
    Dim i_ChangePoolIndex As Integer

    ' The pool's topics are copied into an array first, so ancestors added during the loop are not
    ' themselves expanded again.
    If Me.o__ChangePool.PrimaryTopics(o_Topic) > 0 Then

      For i_ChangePoolIndex = 0 To UBound(o_Topic)

        If f_IsTopicInScope(o_Topic(i_ChangePoolIndex)) Then

          Do

            ' This climbs one level per pass and queues each in-scope ancestor. It stops at the
            ' top, where the parent is Nothing, or at a filtered ancestor when filtered topics are
            ' excluded.
            o_Topic(i_ChangePoolIndex) = f_GetParentTopic(o_Topic(i_ChangePoolIndex))
            If o_Topic(i_ChangePoolIndex) Is Nothing Then

              ' Reached the center topic without finding any collapsed 
              ' levels of the child hierarchy.
              Exit Do

            ElseIf o_Topic(i_ChangePoolIndex).Filtered And Not Me.o__ManagedMarkerSet.IncludeFiltered(False) Then

              ' The content is hidden from the user, and Markers not linked
              ' to it should be processed.  Hence no change to ascendants.
              ' Should not happen because of FilterTree routine.  However,
              ' in practice, the invisibility of objects in the hidden subtree
              ' suggests that events are not even raised to the MMMarkers code.
              ' Instead, the filtered root is removed from the Changepool.
              ' This will occur only if m_ChangeTopic already points to
              '   a root of a filtered tree.  User tried to filter a centraltopic.
              Me.o__ChangePool.Remove(o_Topic(i_ChangePoolIndex))
              ' A filtered ancestor is dropped from the pool and nothing above it is queued.
              Exit Do

            ElseIf f_IsTopicInScope(o_Topic(i_ChangePoolIndex)) Then

              Me.o__ChangePool.Add(Nothing, o_Topic(i_ChangePoolIndex), Nothing, Nothing)

            End If
          Loop
        Else
          ' Out-of-scope topics are discarded rather than expanded.
          Me.o__ChangePool.Remove(o_Topic(i_ChangePoolIndex))
        End If
        ' This clears only the array slot; the pool keeps its own entries.
        o_Topic(i_ChangePoolIndex) = Nothing
      Next
    End If
  End Sub
  '------------------------------------------------------------------------------
  '                      ContainsChangedTopic
  '------------------------------------------------------------------------------
  ' Query whether the target topic is the subject of recent changes since the
  ' last UpdateMarkers was metered, i.e. a secondary in the CollectionChangeTopics.
  '------------------------------------------------------------------------------
  Friend Function ContainsChangedTopic(ByVal m_Topic As Topic) As Boolean

    ' An invalid map never reports changes.
    ContainsChangedTopic = False
    If Me.b__IsValidMap Then
      If Me.b__AutoModeEvents Then
        ' This answers only while auto-mode events are collected. In any other case every topic in
        ' a valid map counts as changed, so updates are full.
        ContainsChangedTopic = (Me.b__AllTopicsChanged Or Me.o__ChangePool.ContainsPrimary(m_Topic))
      Else
        ' Without auto-mode events nothing is tracked, so every topic must be treated as changed.
        ContainsChangedTopic = True
      End If
    End If

  End Function

  '------------------------------------------------------------------------------
  '                      ClearChangedTopic
  '------------------------------------------------------------------------------
  ' Remove the topic from the changes pool.
  '------------------------------------------------------------------------------
  Friend Sub ClearChangedTopic(ByVal m_Topic As Topic)

    If Me.b__IsValidMap Then
      Me.o__ChangePool.Remove(m_Topic)
    End If

  End Sub

  '------------------------------------------------------------------------------
  '                       InsertGroupLegends
  '------------------------------------------------------------------------------
  ' Make the legends visible.
  '------------------------------------------------------------------------------
  Friend Sub InsertGroupLegends()

    Dim o_MapMarkerSet As clsMapMarkerSet

    ' A temporary marker set is loaded and destroyed, so the managed set and its state are left
    ' untouched.
    o_MapMarkerSet = New clsMapMarkerSet(Me)
    o_MapMarkerSet.LoadSettingsAndMarkers(False, True)

    o_MapMarkerSet.InsertGroupLegends()
    o_MapMarkerSet.Destroy()
    o_MapMarkerSet = Nothing

  End Sub

  '------------------------------------------------------------------------------
  '                       TreeView_AfterSelect
  '------------------------------------------------------------------------------
  ' Auto-creating handler thanks to WithEvents.
  '------------------------------------------------------------------------------
  Private Sub p_TreeView_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) _
          Handles o__TreeView.AfterSelect

    Dim i_GroupIndex As Integer
    Dim i_MarkerIndex As Integer
    Dim i_HotListIndex As Integer
    Dim o_HotListItem As clsHotListItem

    With Me.o__TreeView

      ' Keys hold group, marker and hot-list indexes in that order. A missing index parses as
      ' -9999, so the absent fields identify a group, marker or topic node.
      If f_ParseTreeViewNodeKey(.SelectedNode.Name, i_GroupIndex, i_MarkerIndex, i_HotListIndex) Then

        If i_MarkerIndex = N_NoIndex Then

          ' Expand/Collapse nodes
          .SelectedNode.Toggle()

        ElseIf i_HotListIndex = N_NoIndex Then

          ' In editing mode a marker node toggles that marker on the selected topics. Otherwise it
          ' only expands or collapses.
          If Me.b__TreeViewEditing Then

            p_ToggleSelection(i_GroupIndex, i_MarkerIndex)

          Else

            ' Expand/Collapse nodes
            .SelectedNode.Toggle()
          End If

        Else

          ' Move to topic
          o_HotListItem = Me.o__HotList(i_HotListIndex)
          If Not o_HotListItem Is Nothing Then
            If Not o_HotListItem.Topic Is Nothing Then
              If o_Options.FocusWhenSelecting Then
                f_FocusOnTopic(o_HotListItem.Topic)
              Else
                f_ScrollToTopic(o_HotListItem.Topic, True)
              End If
            End If
          End If
        End If
      End If
      ' The selection is cleared, so clicking the same node again raises AfterSelect again.
      .SelectedNode = Nothing

    End With

  End Sub

  '------------------------------------------------------------------------------
  '                      p_ToggleSelection
  '------------------------------------------------------------------------------
  ' Toggle the marker on the selected topics.
  '------------------------------------------------------------------------------
  Friend Sub p_ToggleSelection(ByVal i_GroupIndex As Integer, ByVal i_MarkerIndex As Integer)

    Dim o_TopicWrap As clsTopicWrapper
    Dim o_Marker As clsMarker
    Dim b_Selected As Boolean
    Dim b_OneSelected As Boolean
    Dim b_ToggleIsOn As Boolean
    Dim b_FirstTopic As Boolean = True
    Dim i As Integer

    o_TopicWrap = Nothing
    o_Marker = Nothing

    b_OneSelected = False
    b_ToggleIsOn = True   ' Default to selected again if != 1 topics in selection.
    For i = 1 To Me.m__Document.Selection.Count
      If Me.m__Document.Selection.Item(i).Type = MmDocumentObjectType.mmDocumentObjectTopic Then
        ' This first pass only checks whether every selected topic agrees on having the marker.
        o_TopicWrap = New clsTopicWrapper(Me.m__Document.Selection.Item(i), Me.b__HideCompletedTasks)

        ' First check for all topics that they all have the same MarkerType
        b_Selected = (Me.o__ManagedMarkerSet(i_GroupIndex)(i_MarkerIndex).GetPhysicalMarker(o_TopicWrap, False) <> N_NoIndex)
        o_TopicWrap.Destroy()
        o_TopicWrap = Nothing

        ' When every topic agrees, the marker is toggled: all marked means all cleared, and none
        ' marked means all set. A mixed selection has the marker set on every topic, so two of
        ' three marked leaves all three marked.
        If b_FirstTopic Then
          ' Reset everything if we change direction on reverse order of Action
          b_OneSelected = b_Selected
          b_FirstTopic = False
        Else
          If b_OneSelected <> b_Selected Then
            b_ToggleIsOn = False
            Exit For
          End If
        End If
      End If
    Next

    For i = 1 To Me.m__Document.Selection.Count
      If Me.m__Document.Selection.Item(i).Type = MmDocumentObjectType.mmDocumentObjectTopic Then
        o_TopicWrap = New clsTopicWrapper(Me.m__Document.Selection.Item(i), Me.b__HideCompletedTasks)

        ' Now make the desired pictorial selection
        o_Marker = Me.o__ManagedMarkerSet(i_GroupIndex)(i_MarkerIndex)

        ' Only topics for which f_ScrollToTopic returns True are changed.
        If f_ScrollToTopic(o_TopicWrap.Topic, False) Then

          ' MARKERMAPPING: 20070407-20070409
          If b_ToggleIsOn And b_OneSelected Then

            o_Marker.RemoveMarker(o_TopicWrap, False)
          Else

            o_Marker.SetMarker(o_TopicWrap, False)

          End If
        End If
        o_TopicWrap.Destroy()
        o_TopicWrap = Nothing
      End If
    Next
    o_Marker = Nothing
    If Not o_TopicWrap Is Nothing Then
      o_TopicWrap.Destroy()
      o_TopicWrap = Nothing
    End If
  End Sub

  '------------------------------------------------------------------------------
  '                         p_BeginTreeViewUpdate
  '------------------------------------------------------------------------------
  ' Freeze Treeview when repainting Group/Marker pairs in p_HotListUpdate.
  ' Initial positions are undefined until first p_EndTreeViewUpdate()
  ' Must be preceded by p_ClearTreeView in case there has beena change order.
  '------------------------------------------------------------------------------
  Friend Sub BeginTreeViewUpdate()

    ' Each call must be paired with EndTreeViewUpdate, or the tree stays frozen and stops
    ' repainting.
    Me.o__TreeView.BeginUpdate()

  End Sub

  '------------------------------------------------------------------------------
  '                         p_EndTreeViewUpdate
  '------------------------------------------------------------------------------
  ' Unfreeze Treeview when repainting Group/Marker pairs in p_HotListUpdate.
  '------------------------------------------------------------------------------
  Friend Sub EndTreeViewUpdate()

    Me.o__TreeView.EndUpdate()

  End Sub

  '------------------------------------------------------------------------------
  '                          p_ClearTreeView
  '------------------------------------------------------------------------------
  ' Remove all nodes preparory to updating with revised markerset/hotlist config.
  '------------------------------------------------------------------------------
  Friend Sub ClearTreeView()

    Me.o__TreeView.Nodes.Clear()

  End Sub

  '------------------------------------------------------------------------------
  '                              p_ShowEmptyNodes
  '------------------------------------------------------------------------------
  ' Show empty Group/MarkerNodes by enumerating markers in markerset.
  '------------------------------------------------------------------------------
  Friend Sub ShowEmptyNodes()

    Dim i_GroupIndex As Integer
    Dim i_MarkerIndex As Integer
    Dim o_MarkerNode As System.Windows.Forms.TreeNode

    o_MarkerNode = Nothing
    ' Indexes follow the managed set's current order. Existing nodes are reused by key and new
    ' ones are inserted in index order.
    For i_GroupIndex = 0 To (Me.o__ManagedMarkerSet.Count - 1)
      For i_MarkerIndex = 0 To (Me.o__ManagedMarkerSet(i_GroupIndex).Count - 1)

        ' Ignore catchall - has only UnAssigned topics
        If Not Me.o__ManagedMarkerSet(i_GroupIndex)(i_MarkerIndex).IsCatchall Then

          f_AddTreeViewMarkerNode(o_MarkerNode, i_GroupIndex, i_MarkerIndex)

        End If
      Next
    Next
    Me.p_RefreshNodeToolTips()
    o_MarkerNode = Nothing

  End Sub

  '------------------------------------------------------------------------------
  '                              p_HideEmptyNodes
  '------------------------------------------------------------------------------
  Friend Sub HideEmptyNodes()

    Dim o_GroupNode As System.Windows.Forms.TreeNode
    Dim o_MarkerNode As System.Windows.Forms.TreeNode
    Dim b_Deleted As Boolean

    o_GroupNode = Nothing
    o_MarkerNode = Nothing

    b_Deleted = False
    ' Removing a node while iterating its collection would break the For Each. Each removal
    ' therefore exits both loops, and the scan restarts until a full pass removes nothing. A
    ' marker removal that empties its group is caught on the next pass.
    While b_Deleted = False
      b_Deleted = True
      For Each o_GroupNode In Me.o__TreeView.Nodes
        If o_GroupNode.Nodes.Count = 0 Then
          o_GroupNode.Remove()
          b_Deleted = False
        Else
          For Each o_MarkerNode In o_GroupNode.Nodes
            If o_MarkerNode.Nodes.Count = 0 Then
              o_MarkerNode.Remove()
              b_Deleted = False
              Exit For
            End If
          Next
        End If
        If b_Deleted = False Then
          Exit For
        End If
      Next
    End While
    Me.p_RefreshNodeToolTips()
    o_MarkerNode = Nothing
    o_GroupNode = Nothing

  End Sub

  '------------------------------------------------------------------------------
  '                          p_RefreshNodeToolTips
  '------------------------------------------------------------------------------
  Private Sub p_RefreshNodeToolTips()

    ' Refresh visible nodes
    Dim o_Node As System.Windows.Forms.TreeNode
    Dim o_SubNode As System.Windows.Forms.TreeNode

    o_SubNode = Nothing
    o_Node = Nothing
    ' Only group and marker nodes are refreshed here; topic nodes keep their own tooltips.
    For Each o_Node In Me.o__TreeView.Nodes
      ' Change the widths if necessary
      p_SetNodeToolTip(o_Node)
      For Each o_SubNode In o_Node.Nodes
        p_SetNodeToolTip(o_SubNode)
      Next
    Next
    o_SubNode = Nothing
    o_Node = Nothing

  End Sub

  '------------------------------------------------------------------------------
  '                          p_AddTreeViewGroupNode
  '------------------------------------------------------------------------------
  Private Function f_AddTreeViewGroupNode( _
      ByRef o_GroupNode As System.Windows.Forms.TreeNode _
    , ByVal i_GroupIndex As Integer) As Boolean

    Dim i_InsertBefore As Integer
    Dim i_ThisGroupIndex As Integer
    Dim i_ThisMarkerIndex As Integer
    Dim i_ThisTopicIndex As Integer
    Dim s_GroupKey As String
    Dim s_IconPath As String
    Dim s_GroupName As String
    Dim b_OK As Boolean

    s_GroupKey = Me.f_BuildTreeViewNodeKey(i_GroupIndex)
    s_IconPath = ""
    s_GroupName = Me.o__ManagedMarkerSet(i_GroupIndex).Name

    b_OK = True
    ' The key includes the group signature, so a group whose configuration changed gets a new node
    ' instead of reusing the old one.
    If Me.o__TreeView.Nodes.ContainsKey(s_GroupKey) Then

      ' New item already exists in the list
      o_GroupNode = Me.o__TreeView.Nodes.Item(s_GroupKey)
    Else

      ' First find the appropriate location for inserting
      i_InsertBefore = Me.o__TreeView.Nodes.Count

      ' New groups go before the first node with a higher group index. Inserting group 3 among
      ' groups 0, 2 and 5 places it at position 2.
      For Each o_GroupNode In Me.o__TreeView.Nodes
        If Me.f_ParseTreeViewNodeKey(o_GroupNode.Name, i_ThisGroupIndex, i_ThisMarkerIndex, i_ThisTopicIndex) Then
          If i_ThisGroupIndex > i_GroupIndex Then
            i_InsertBefore = o_GroupNode.Index
            Exit For
          End If
        End If
      Next

      ' Insert the new item at the appropriate place
      o_GroupNode = Me.o__TreeView.Nodes.Insert(i_InsertBefore, s_GroupKey, s_GroupName)
      ' The Tag must be set before p_SetNodeToolTip, which reads it.
      o_GroupNode.Tag = T_GroupNodeTag

      ' Test that the width of the item is necessary
      p_SetNodeToolTip(o_GroupNode)

      ' Plug any visible custom icon image into the imagelist.
      If Me.o__ManagedMarkerSet(i_GroupIndex).HasImageKey Then

        s_IconPath = Me.o__ManagedMarkerSet(i_GroupIndex).ImageKey
        Try
          If Not Me.o__TreeView.ImageList.Images.ContainsKey(s_IconPath) Then
            Me.o__TreeView.ImageList.Images.Add(s_IconPath, CType(My.Resources.ResourceManager.GetObject(s_IconPath), Bitmap))
          End If

          'appends the group node to treeview
          o_GroupNode.ImageKey = s_IconPath
          o_GroupNode.SelectedImageKey = s_IconPath

        Catch ex As Exception
          ' A missing icon only marks the result as failed. The node still exists with the default
          ' image.
          b_OK = False
        End Try

      End If

      ' Every new group node gets its own Font instance.
      o_GroupNode.NodeFont = New System.Drawing.Font("Arial", 9, System.Drawing.FontStyle.Bold)
      o_GroupNode.ForeColor = System.Drawing.Color.FromArgb(255, 60, 91, 208)
    End If
    Return b_OK

  End Function

  '------------------------------------------------------------------------------
  '                          p_AddTreeViewMarkerNode
  '------------------------------------------------------------------------------
  ' Place Marker in TreeView
  '------------------------------------------------------------------------------
  Private Function f_AddTreeViewMarkerNode( _
      ByRef o_MarkerNode As System.Windows.Forms.TreeNode _
    , ByVal i_GroupIndex As Integer _
    , ByVal i_MarkerIndex As Integer) As Boolean

    Dim i_InsertBefore As Integer
    Dim i_ThisGroupIndex As Integer
    Dim i_ThisMarkerIndex As Integer
    Dim i_ThisTopicIndex As Integer
    Dim s_MarkerKey As String
    Dim o_GroupNode As System.Windows.Forms.TreeNode
    Dim s_IconPath As String
    Dim s_MarkerName As String
    Dim b_OK As Boolean

    s_MarkerKey = Me.f_BuildTreeViewNodeKey(i_GroupIndex, i_MarkerIndex)
    o_GroupNode = Nothing
    s_IconPath = ""
    s_MarkerName = Me.o__ManagedMarkerSet(i_GroupIndex)(i_MarkerIndex).Name

    ' f_AddTreeViewGroupNode always returns a node, existing or new, so o_GroupNode is not Nothing
    ' below.
    b_OK = (Me.f_AddTreeViewGroupNode(o_GroupNode, i_GroupIndex))
    If o_GroupNode.Nodes.ContainsKey(s_MarkerKey) Then

      ' New item already exists in the list
      o_MarkerNode = o_GroupNode.Nodes.Item(s_MarkerKey)

    Else

      ' First find the appropriate location for inserting
      i_InsertBefore = o_GroupNode.Nodes.Count

      For Each o_MarkerNode In o_GroupNode.Nodes
        If Me.f_ParseTreeViewNodeKey(o_MarkerNode.Name, i_ThisGroupIndex, i_ThisMarkerIndex, i_ThisTopicIndex) Then
          If i_ThisMarkerIndex > i_MarkerIndex Then
            i_InsertBefore = o_MarkerNode.Index
            Exit For
          End If
        End If
      Next

      ' Insert the new item at the appropriate place
      o_MarkerNode = o_GroupNode.Nodes.Insert(i_InsertBefore, s_MarkerKey, s_MarkerName)
      o_MarkerNode.Tag = T_MarkerNodeTag

      ' Test that the width of the items is necessary
      p_SetNodeToolTip(o_MarkerNode)
      p_SetNodeToolTip(o_GroupNode)

    End If

    ' Find the best available marker to map to Group/Marker icon
    Try

      Select Case Me.o__ManagedMarkerSet(i_GroupIndex)(i_MarkerIndex).ImageType

        Case clsMarker.enumMarkerImageType.mit_MyResources

          s_IconPath = Me.o__ManagedMarkerSet(i_GroupIndex)(i_MarkerIndex).ImageKey
          If Not Me.o__TreeView.ImageList.Images.ContainsKey(s_IconPath) Then
            Me.o__TreeView.ImageList.Images.Add(s_IconPath, CType(My.Resources.ResourceManager.GetObject(s_IconPath), Bitmap))
          End If

        Case clsMarker.enumMarkerImageType.mit_CustomIcon

          If Not Me.o__ManagedMarkerSet(i_GroupIndex)(i_MarkerIndex).CustomIcon Is Nothing _
              AndAlso Me.o__ManagedMarkerSet(i_GroupIndex)(i_MarkerIndex).CustomIcon.IsLoaded Then
            s_IconPath = Me.o__ManagedMarkerSet(i_GroupIndex)(i_MarkerIndex).CustomIcon.PrimarySig

            If Not Me.o__TreeView.ImageList.Images.ContainsKey(s_IconPath) Then
              Me.o__TreeView.ImageList.Images.Add(s_IconPath, New Bitmap(Me.o__ManagedMarkerSet(i_GroupIndex)(i_MarkerIndex).CustomIcon.Path))
            End If
          End If
          ' A custom icon that is not loaded falls back to the "missing" image and reports
          ' failure.
          If s_IconPath.Length = 0 Then
            s_IconPath = T_ImageMissing
            If Not Me.o__TreeView.ImageList.Images.ContainsKey(s_IconPath) Then
              Me.o__TreeView.ImageList.Images.Add(s_IconPath, CType(My.Resources.ResourceManager.GetObject(s_IconPath), Bitmap))
            End If
            b_OK = False

          End If
      End Select

      ' Character and colour groups derive a per-marker image from the base icon.
      Select Case Me.o__ManagedMarkerSet(i_GroupIndex).Type
        Case MmMapMarkerGroupType.mmMapMarkerGroupTypeFontColor, MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor

          ' If the Marker/Markergroup offers the option to modify the image in place, i.e.
          ' recolour (MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor)
          Dim o_BitmapNew As Bitmap
          o_BitmapNew = New Bitmap(CType(Me.o__TreeView.ImageList.Images.Item(s_IconPath).Clone, Image))

          ' When ModifyBitmap returns False, the node keeps whatever image key it already had.
          If Me.o__ManagedMarkerSet(i_GroupIndex)(i_MarkerIndex).ModifyBitmap(o_BitmapNew) Then

            ' The marker signature is appended to the key, so markers sharing a base icon but
            ' differing in colour or character keep separate images.
            s_IconPath &= Me.o__ManagedMarkerSet(i_GroupIndex)(i_MarkerIndex).Signature(False)
            Me.o__TreeView.ImageList.Images.Add(s_IconPath, o_BitmapNew)
            o_MarkerNode.ImageKey = s_IconPath
            o_MarkerNode.SelectedImageKey = s_IconPath
          End If

          o_BitmapNew.Dispose()
          o_BitmapNew = Nothing
        Case Else
          'appends node to treeview
          o_MarkerNode.ImageKey = s_IconPath
          o_MarkerNode.SelectedImageKey = s_IconPath
      End Select

    Catch ex As Exception
      b_OK = False
    End Try
    o_GroupNode = Nothing
    Return b_OK

  End Function

  '------------------------------------------------------------------------------
  '                          AddTreeViewTopicNode
  '------------------------------------------------------------------------------
  ' Called from clsHotList object
  ' Pass multiple references through ByRef o_TopicNode
  '------------------------------------------------------------------------------
  Friend Function AddTreeViewTopicNode( _
                         ByRef o_TopicNode As System.Windows.Forms.TreeNode _
                       , ByVal i_GroupIndex As Integer _
                       , ByVal i_MarkerIndex As Integer _
                       , ByVal i_HotListIndex As Integer) As Boolean

    Dim i_InsertBefore As Integer
    Dim i As Integer
    Dim s_TopicKey As String
    Dim o_MarkerNode As System.Windows.Forms.TreeNode
    Dim s_ImageKey As String
    Dim s_TopicAName As String
    Dim b_OK As Boolean

    s_TopicKey = Me.f_BuildTreeViewNodeKey(i_GroupIndex, i_MarkerIndex, i_HotListIndex)
    o_MarkerNode = Nothing
    s_ImageKey = T_ImageTopic
    s_TopicAName = Me.o__HotList.Item(i_HotListIndex).Text
    ' Topics with empty text get a substitute label, so they still sort and display.
    If s_TopicAName.Length = 0 Then
      s_TopicAName = f_GetMessage(297)
    End If


    b_OK = (Me.f_AddTreeViewMarkerNode(o_MarkerNode, i_GroupIndex, i_MarkerIndex))
    ' A topic node is reused only when its text still matches. A renamed topic is removed and
    ' reinserted, so its alphabetical position follows the new name.
    If o_MarkerNode.Nodes.ContainsKey(s_TopicKey) Then

      ' New item already exists in the list
      o_TopicNode = o_MarkerNode.Nodes.Item(s_TopicKey)
      If o_TopicNode.Text <> s_TopicAName Then
        o_TopicNode.Remove()
        o_TopicNode = Nothing
      End If

    End If

    ' Callers must pass Nothing or the node for this key. Any other node that survives the check
    ' above skips insertion and is returned as is.
    If o_TopicNode Is Nothing Then

      ' First find the appropriate location for inserting
      i_InsertBefore = o_MarkerNode.Nodes.Count
      For i = 0 To (o_MarkerNode.Nodes.Count - 1)

        ' Alphabetically increasing order.  Value of 0 should be impossible.
        If String.Compare(o_MarkerNode.Nodes(i).Text, s_TopicAName, True) >= 0 Then
          ' The comparison ignores case, and the new node goes before the first node that compares
          ' equal or greater. Inserting "beta" among "alpha" and "Delta" places it at position 1.
          i_InsertBefore = i
          Exit For
        End If
      Next

      ' Insert the new item at the appropriate place
      o_TopicNode = o_MarkerNode.Nodes.Insert(i_InsertBefore, s_TopicKey, s_TopicAName)
      o_TopicNode.Tag = T_TopicNodeTag

      ' Test that the width of the items is necessary
      p_SetNodeToolTip(o_TopicNode)
      p_SetNodeToolTip(o_MarkerNode)

      ' A missing topic image is ignored, and the node keeps the tree's default image.
      Try

        If Not Me.o__TreeView.ImageList.Images.ContainsKey(s_ImageKey) Then
          Me.o__TreeView.ImageList.Images.Add(s_ImageKey, CType(My.Resources.ResourceManager.GetObject(s_ImageKey), Bitmap))
        End If

        'appends node to treeview
        o_TopicNode.ImageKey = s_ImageKey
        o_TopicNode.SelectedImageKey = s_ImageKey

      Catch ex As Exception

      End Try

    End If

    o_MarkerNode = Nothing

    Return b_OK

  End Function

  '------------------------------------------------------------------------------
  '                      p_SetNodeToolTip
  '------------------------------------------------------------------------------
  ' Implement summary pop-ups for did agnostic user interface.
  ' Limit titles and comments in tooltips to about 40 characters.
  '------------------------------------------------------------------------------
  Private Sub p_SetNodeToolTip(ByVal o_Node As System.Windows.Forms.TreeNode)

    Dim s_ToolTip As String
    Dim s_NodeType As String

    s_ToolTip = ""
    ' Tag must already be set. Marker and topic tooltips read Parent.Text, so those nodes must
    ' already be inserted.
    s_NodeType = o_Node.Tag.ToString
    If s_NodeType = T_GroupNodeTag Then
      ' The tooltip includes the child count, so it is refreshed whenever children are added or
      ' removed.
      s_ToolTip = f_GetMessage(291, f_Wrap(o_Node.Text), o_Node.Nodes.Count.ToString)
    ElseIf s_NodeType = T_MarkerNodeTag Then
      If Me.b__TreeViewEditing Then
        s_ToolTip = f_GetMessage(294)
      Else
        ' In editing mode, marker nodes show the toggle hint instead of the count.
        s_ToolTip = f_GetMessage(292, f_Wrap(o_Node.Parent.Text), f_Indent(f_Wrap(o_Node.Text)), f_Indent(o_Node.Nodes.Count.ToString))
      End If
    ElseIf s_NodeType = T_TopicNodeTag Then
      s_ToolTip = f_GetMessage(293, f_Wrap(o_Node.Parent.Text), f_Indent(f_Wrap(o_Node.Text)))
    End If
    ' If we don't do this, the tooltip remains open above the treeview
    '  even if the hotlistpane loses focus.
    o_Node.ToolTipText = f_Pad(s_ToolTip, "", " ")

  End Sub

  '------------------------------------------------------------------------------
  '                      p_RemoveTreeViewTopicNode
  '------------------------------------------------------------------------------
  Friend Function RemoveTreeViewTopicNode(ByVal i_GroupIndex As Integer, ByVal i_MarkerIndex As Integer, ByVal i_HotListIndex As Integer) As Boolean

    Dim s_Key As String
    Dim o_GroupNode As System.Windows.Forms.TreeNode
    Dim o_MarkerNode As System.Windows.Forms.TreeNode
    Dim b_OK As Boolean

    o_GroupNode = Nothing
    o_MarkerNode = Nothing
    b_OK = False
    Try
      s_Key = Me.f_BuildTreeViewNodeKey(i_GroupIndex)
      If Me.o__TreeView.Nodes.ContainsKey(s_Key) Then

        ' Find group node
        o_GroupNode = Me.o__TreeView.Nodes(s_Key)

        ' Find marker node
        s_Key = Me.f_BuildTreeViewNodeKey(i_GroupIndex, i_MarkerIndex)
        If o_GroupNode.Nodes.ContainsKey(s_Key) Then

          o_MarkerNode = o_GroupNode.Nodes(s_Key)

          ' We already checked for the existence of the Group node.
          s_Key = Me.f_BuildTreeViewNodeKey(i_GroupIndex, i_MarkerIndex, i_HotListIndex)

          ' There should be only one instance of the target
          If o_MarkerNode.Nodes.ContainsKey(s_Key) Then

            ' The result is True only when the topic node itself was found and removed.
            o_MarkerNode.Nodes.Item(s_Key).Remove()
            p_SetNodeToolTip(o_MarkerNode)

            b_OK = True

          End If

          ' Optmise Hotlist by hiding empty nodes - relationship between Group
          ' and Marker not checked.

          If Not Me.b__TreeViewEditing And o_MarkerNode.Nodes.Count = 0 Then
            ' Empty marker and group nodes are pruned only outside editing mode. Editing keeps
            ' them so markers with no topics can still be clicked to toggle.
            o_MarkerNode.Remove()
            p_SetNodeToolTip(o_GroupNode)
          End If

        End If
        ' Optmise Hotlist by hiding empty nodes
        If Not Me.b__TreeViewEditing And o_GroupNode.Nodes.Count = 0 Then
          ' This check runs even when the marker node was not found.
          o_GroupNode.Remove()
        End If
      End If
    Catch ex As Exception
      ' Oops there's been an error
      p_HandleError("While removing node from TreeView", "", ex)
      b_OK = False
    End Try
    o_MarkerNode = Nothing
    o_GroupNode = Nothing
    Return b_OK

  End Function
  '------------------------------------------------------------------------------
  '                          f_BuildTreeViewNodeKey
  '------------------------------------------------------------------------------
  ' Convert formatted citation into lookup key
  '------------------------------------------------------------------------------
  Private Function f_BuildTreeViewNodeKey(Optional ByVal i_GroupIndex As Integer = N_NoIndex, _
                                         Optional ByVal i_MarkerIndex As Integer = N_NoIndex, _
                                         Optional ByVal i_HotListIndex As Integer = N_NoIndex) As String

    Dim s_Key As String

    ' This produces "g,m,h," with an empty field for each omitted (-9999) index. Group 2, marker
    ' 5, hot-list item 17 gives "2,5,17,", and group 2 alone gives "2,,,".
    s_Key = f_Format("%2%%1%%3%%1%%4%%1%", ",", IIf(i_GroupIndex = N_NoIndex, "", i_GroupIndex.ToString), IIf(i_MarkerIndex = N_NoIndex, "", i_MarkerIndex.ToString), IIf(i_HotListIndex = N_NoIndex, "", i_HotListIndex.ToString))
    If Not i_GroupIndex = N_NoIndex Then

      If i_GroupIndex >= 0 And i_GroupIndex < Me.o__ManagedMarkerSet.Count Then

        ' Signatures follow the third comma, so the parser never reads them, even if they contain
        ' commas. A node built for an earlier configuration then no longer matches.
        s_Key &= Me.o__ManagedMarkerSet(i_GroupIndex).Signature
        If Not i_MarkerIndex = N_NoIndex Then
          If (i_MarkerIndex >= 0) And i_MarkerIndex < Me.o__ManagedMarkerSet(i_GroupIndex).Count Then
            s_Key &= Me.o__ManagedMarkerSet(i_GroupIndex)(i_MarkerIndex).Signature(True)
          Else
            ' An out-of-range index still yields a key, marked with "?" in place of the signature.
            s_Key &= "?"
          End If
        End If
      Else
        s_Key &= "?"
      End If

    End If

    Return s_Key

  End Function

  '------------------------------------------------------------------------------
  '                          f_ParseTreeViewNodeKey
  '------------------------------------------------------------------------------
  ' Extract the indexes from the formatted key
  '------------------------------------------------------------------------------
  Private Function f_ParseTreeViewNodeKey(ByVal s_Name As String, _
                                         ByRef i_GroupIndex As Integer, _
                                         ByRef i_MarkerIndex As Integer, _
                                         ByRef i_HotListIndex As Integer) As Boolean

    Dim b_OK As Boolean
    Dim a_Values() As String

    i_GroupIndex = N_NoIndex
    i_MarkerIndex = N_NoIndex
    i_HotListIndex = N_NoIndex

    Try
      ' Any non-blank name succeeds. Fewer than three fields leaves all indexes at -9999, while a
      ' non-numeric field throws and returns False.
      If s_Name.Trim.Length > 0 Then
        a_Values = s_Name.Split(","c)
        If UBound(a_Values) >= 2 Then

          ' These are implicit string-to-integer conversions, so the first three fields must be
          ' plain integers or empty.
          If a_Values(0).Length > 0 Then i_GroupIndex = a_Values(0)
          If a_Values(1).Length > 0 Then i_MarkerIndex = a_Values(1)
          If a_Values(2).Length > 0 Then i_HotListIndex = a_Values(2)

        End If
        b_OK = True

      End If
    Catch ex As Exception
      b_OK = False
    End Try

    Return b_OK

  End Function

  '------------------------------------------------------------------------------
  '                      TreeViewAsString
  '------------------------------------------------------------------------------
  ' Converts the TreeView based on the Marker Input list to a string for export
  ' into TreeMap.  Section data are autoindexing.
  ' See also clsHotList.HtmlHotList()
  '------------------------------------------------------------------------------
  Friend Function TreeViewAsString(Optional ByVal s_Indent As String = "  ") As String

    Dim s_TreeView As String
    Dim s_SectionA As String
    Dim s_SectionB As String
    Dim i_LevelACounter As Integer
    Dim i_LevelBCounter As Integer
    Dim i_LevelCCounter As Integer
    Dim o_NodeA As TreeNode
    Dim o_NodeB As TreeNode
    Dim o_NodeC As TreeNode
    Dim s_Temp As String

    ' Ideally, this tree export to HTML and other formats should be built into
    ' the HotList, just like HotlistAsHTML().

    s_TreeView = ""
    o_NodeA = Nothing
    o_NodeB = Nothing
    o_NodeC = Nothing

    i_LevelACounter = 0
    For Each o_NodeA In Me.o__TreeView.Nodes

      ' Group and marker headings are written only once a topic below them survives the filter, so
      ' empty sections leave no lines.
      s_SectionA = "" ' So no blank rows added when filtering out subsort levels.
      i_LevelBCounter = 0
      For Each o_NodeB In o_NodeA.Nodes

        s_SectionB = "" ' Used for a consistency check.
        i_LevelCCounter = 0

        For Each o_NodeC In o_NodeB.Nodes

          ' ----------------------------------------------
          ' Implement filters below

          s_Temp = ""
          ' Topic nodes whose text starts with "#" are left out of the export.
          If Not o_NodeC.Text.StartsWith("#") Then
            i_LevelCCounter += 1
            s_Temp = f_Format("%1%%1%%2%%n%", s_Indent, o_NodeC.Text, i_LevelACounter.ToString, i_LevelBCounter.ToString, i_LevelCCounter.ToString)
          End If


          ' ----------------------------------------------
          ' Propagate titles of highest level maps

          If s_Temp.Length > 0 Then

            ' However, do not pass the titlebody sections until the first unfiltered
            ' citation is encountered.
            If s_SectionB.Length = 0 Then

              ' Groups are written without indent, markers with one s_Indent and topics with two.
              If s_SectionA.Length = 0 Then

                i_LevelACounter += 1
                s_SectionA = f_Format("%2%%n%", s_Indent, o_NodeA.Text, i_LevelACounter.ToString)
                s_TreeView &= s_SectionA

              End If
              i_LevelBCounter += 1
              s_SectionB = f_Format("%1%%2%%n%", s_Indent, o_NodeB.Text, i_LevelACounter.ToString, i_LevelBCounter.ToString)
              s_TreeView &= s_SectionB

            End If
            s_TreeView &= s_Temp

          End If

        Next ' o_NodeC

      Next ' o_NodeB

    Next ' o_NodeA

    o_NodeC = Nothing
    o_NodeB = Nothing
    o_NodeA = Nothing

    Return s_TreeView

  End Function

  '------------------------------------------------------------------------------
  '                      Dump
  '------------------------------------------------------------------------------
  ' Get human-readable version of class object for debug trace.
  '------------------------------------------------------------------------------
  Friend Function Dump(ByVal s_Prefix As String, ByVal b_Extended As Boolean) As String

    Const S_Template As String = "%1% Map <%2%> ActiveMode=%3% AutoMode=%4%"

    Return f_Format(S_Template, s_Prefix, Me.m__Document.Name, Me.b__ActiveMode.ToString, Me.b__AutoMode.ToString)

  End Function


End Class

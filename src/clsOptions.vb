' Holds the add-in's user options: each is loaded from stored settings when the object is built,
' kept in a field, and written back only when its setter sees a changed value. The constructor
' also builds frmOptions and registers its window handle with MindManager as an option pane. That
' pane's InitializeData event copies the current values into the form's controls, and its Submit
' event sends them back through the same setters. Trial licensing runs last in construction
' through clsLicense and a telltale registry value. Read-only properties supply vendor, help and
' update locations from numbered messages, plus bitmaps loaded on first use, and Destroy releases
' all of these.
Imports System.Drawing
Imports System.Net
Imports System.Windows.Forms
Imports Mindjet.MindManager.Interop
Friend Class clsOptions
    ''' <summary>
    ''' Declared WithEvents so the InitializeData, ValidateData and Submit handlers below are wired
    ''' to it; if f_CreateOptionPane failed it stays Nothing and none of them fire.
    ''' </summary>
    Private WithEvents m__OptionPane As OptionPane = Nothing
    ''' <summary>
    ''' Tears down what the constructor and the lazy getters created: the licence, any bitmap that
    ''' was loaded, the option pane and the form.
    ''' </summary>
    Friend Sub Destroy()
        If o__License IsNot Nothing Then
            o__License.Destroy()
            o__License = Nothing
        End If
        If o__picActive IsNot Nothing Then
            o__picActive.Dispose()
            o__picActive = Nothing
        End If
        If o__picUpdate IsNot Nothing Then
            o__picUpdate.Dispose()
            o__picUpdate = Nothing
        End If
        If o__picAuto IsNot Nothing Then
            o__picAuto.Dispose()
            o__picAuto = Nothing
        End If
        If o__picConfigure IsNot Nothing Then
            o__picConfigure.Dispose()
            o__picConfigure = Nothing
        End If
        If o__picAbout IsNot Nothing Then
            o__picAbout.Dispose()
            o__picAbout = Nothing
        End If
        If o__picHelp IsNot Nothing Then
            o__picHelp.Dispose()
            o__picHelp = Nothing
        End If
        ' The pane is removed from MindManager before the form whose window handle it was
        ' registered with is disposed.
        If m__OptionPane IsNot Nothing Then m__OptionPane.Delete()
        m__OptionPane = Nothing
        o__frmOptions.Dispose()
        o__frmOptions = Nothing

        ' Only the reference is dropped; a later read of DefconBehaviours would build a fresh
        ' empty instance.
        o__DefconBehaviours = Nothing
    End Sub
    ''' <summary>
    ''' Order matters here: the licence must exist before the last step, and the form before the
    ''' pane.
    ''' </summary>
    Friend Sub New()
        'define licence details

        'assign licence values to member object
        o__License = New clsLicense(N_OutboundProduct, 2)

        'restore values of persistent options

        'Application initialisation
        s__InitComplete = f_ReadStringOption(T_InitComplete, T_DefInitComplete, "")

        'behaviour options
        b__ShowSplash = f_ReadBooleanOption(T_ShowSplash, B_DefShowSplash, "")

        'UI options
        b__ShowHotListButtons = f_ReadBooleanOption(T_ShowHotListButtons, B_DefShowHotListButtons, "")
        b__RibbonShortcuts = f_ReadBooleanOption(T_RibbonShortcuts, B_DefRibbonShortcuts, "")

        b__WarnBeforeOverwrite = f_ReadBooleanOption(T_WarnBeforeOverwrite, B_DefWarnBeforeOverwrite, "")
        b__CompatibilityWarnings = f_ReadBooleanOption(T_CompatibilityWarnings, B_DefCompatibilityWarnings, "")
        b__FocusWhenSelecting = f_ReadBooleanOption(T_FocusWhenSelecting, B_DefFocusWhenSelecting, "")
        b__ShowToolTips = f_ReadBooleanOption(T_ShowToolTips, B_DefShowToolTips, "")

        'Defcon options
        b__DefconRollupCT = f_ReadBooleanOption(T_DefconRollupCT, Utilities.B_DefRollupCT, "")
        b__DefconIncludeFiltered = f_ReadBooleanOption(T_DefconIncludeFiltered, Utilities.B_DefIncludeFiltered, "")
        b__DefconIncludeOrphans = f_ReadBooleanOption(T_DefconIncludeOrphans, Utilities.B_DefIncludeOrphans, "")
        b__DefconIgnoreLegends = f_ReadBooleanOption(T_DefconIgnoreLegends, Utilities.B_DefIgnoreLegends, "")

        'Configure MindManager options pane
        'create the Options Pane object
        o__frmOptions = New frmOptions(PicHelp)

        'add the new option pane to MindManager
        m__OptionPane = f_CreateOptionPane(My.Resources.T_AddInDisplayNameShort, o__frmOptions.Handle.ToInt32)

        ' The stored integer is held to the range 0 to 2, falls back to grp_AskMe when absent, and
        ' is then cast back to the enum.
        e__GroupRemovalPermission = CType(f_ReadIntegerOption(T_GroupRemovalPermission, 0, 2, CInt(clsActiveLegends.enumGroupRemovalPermission.grp_AskMe), ""),  _
                clsActiveLegends.enumGroupRemovalPermission)

        ' The calendar is refreshed first because the upper bound for the stored fiscal-year index
        ' comes from o_Calendar.FYearHighestIndex.
        p_RefreshCalendar()
        i__FYearIndex = f_ReadIntegerOption(T_FYearIndex, 0, o_Calendar.FYearHighestIndex, N_DefFYearIndex, "")

        'set trial status
        p_InitLicenseKey()

    End Sub
    Friend Property InitComplete() As String
        Get
            Return s__InitComplete
        End Get
        Set(ByVal Value As String)
            ' Same write-on-change pattern as the other setters, so assigning an unchanged value
            ' does not touch storage.
            If s__InitComplete <> Value Then
                s__InitComplete = Value
                p_WriteStringOption(T_InitComplete, s__InitComplete, "")
            End If
        End Set
    End Property
    Private Sub p_InitLicenseKey()
        ' Passes whether the telltale value already exists, the product number, a 30-day trial
        ' period and a 2-day expiry warning; only a True result sets the telltale, and the setter
        ' writes it at most once.
        If o__License.SetTrial(HasTellTale, N_OutboundProduct, N_TrialPeriod, N_ExpiryWarningPeriod) Then
            'if a new trial license is created, then mark this instance as telltaled 
            HasTellTale = True
        End If

    End Sub
    Private Const T_InitComplete As String = "MM9InitComplete"
    Private Const T_DefInitComplete As String = ""
    Private Const N_TrialPeriod As Integer = 30
    Private Const N_ExpiryWarningPeriod As Integer = 2
    Private Const N_OutboundProduct As Integer = 203
    ''' <summary>
    ''' The Static local builds the name once per instance, filling the %1% slot of T_TelltaleValue
    ''' with the product number 203; the later arguments are passed as their own placeholder text.
    ''' </summary>
    Private Function f_TelltaleValue() As String
        Static s_TelltaleValue As String = f_Format(T_TelltaleValue, N_OutboundProduct.ToString, _
                "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
        Return s_TelltaleValue
    End Function
    Private Const T_TelltaleValue As String = "Compatibility.%1%"
    Private Property HasTellTale() As Boolean
        Get
            ' While s__TellTaleKey is empty, every read looks the value up again under the
            ' MindManager 9 settings key, and any non-empty string counts as present.
            If s__TellTaleKey.Length = 0 Then b__HasTelltale = (f_ReadStringOption(f_TelltaleValue, "", "Software\Mindjet\MindManager\9\Settings").Length > 0)
            Return b__HasTelltale
        End Get
        Set(ByVal value As Boolean)
            ' Writes only on a False-to-True change; the stored data is the MindManager version
            ' from f_GetMMVersion, and nothing ever clears it.
            If value = True And b__HasTelltale = False Then
                p_WriteStringOption(f_TelltaleValue(), f_GetMMVersion(), "Software\Mindjet\MindManager\9\Settings")
                b__HasTelltale = True
            End If
        End Set
    End Property
    Private s__InitComplete As String = ""
    Private s__TellTaleKey As String = ""
    Private b__HasTelltale As Boolean = False

    'manages trial licence expiry periods
    Private o__License As clsLicense
    Friend ReadOnly Property License() As clsLicense
        Get
            Return o__License
        End Get
    End Property

    Private b__StrictBehaviours As Boolean = False
    ''' <summary>
    ''' b__StrictBehaviours is set only by its initialiser in this class, so here the property
    ''' reports False.
    ''' </summary>
    Friend ReadOnly Property StrictBehaviours() As Boolean
        Get
            Return b__StrictBehaviours
        End Get
    End Property
    Private Const B_DefStrictBehaviours As Boolean = False

    Private b__ShowSplash As Boolean = True
    ''' <summary>
    ''' The getter ORs in ForceSplash, so while a purchase warning is active the splash shows
    ''' whatever the user chose.
    ''' </summary>
    Friend Property ShowSplash() As Boolean
        Get
            Return (b__ShowSplash Or ForceSplash)
        End Get
        Set(ByVal b_Value As Boolean)
            ' Compares with the stored preference rather than the getter, so with the splash
            ' forced on and the preference already False, assigning False does nothing.
            If b_Value <> b__ShowSplash Then
                b__ShowSplash = b_Value

                p_WriteBooleanOption(T_ShowSplash, b__ShowSplash, "")

                ' Turning the option on shows the splash at once through p_ModalSplash; turning it
                ' off shows nothing.
                If b_Value Then p_ModalSplash()

            End If
        End Set

    End Property
    ''' <summary>
    ''' True whenever the licence reports a purchase warning for the argument -1; the option pane
    ''' then disables the splash box.
    ''' </summary>
    Friend ReadOnly Property ForceSplash() As Boolean
        Get
            Return o__License.HasPurchaseWarning(-1)
        End Get
    End Property
    Friend Const B_ModalSplash As Boolean = True
    Private b__ForceSplash As Boolean = False
    Private Const B_DefShowSplash As Boolean = True
    Private Const T_ShowSplash As String = "ShowSplash"

    Private b__ShowHotListButtons As Boolean = True
    ''' <summary>
    ''' The option pane handlers below neither show nor set this value, so it changes only when
    ''' other code assigns it.
    ''' </summary>
    Friend Property ShowHotListButtons() As Boolean
        Get
            Return b__ShowHotListButtons
        End Get
        Set(ByVal Value As Boolean)
            If Value <> b__ShowHotListButtons Then
                b__ShowHotListButtons = Value

                p_WriteBooleanOption(T_ShowHotListButtons, b__ShowHotListButtons, "")
            End If
        End Set
    End Property
    Private Const B_DefShowHotListButtons As Boolean = True
    Private Const T_ShowHotListButtons As String = "ShowHotListButtons"

    Private b__RibbonShortcuts As Boolean = True
    Friend Property RibbonShortcuts() As Boolean
        Get
            Return b__RibbonShortcuts
        End Get
        Set(ByVal Value As Boolean)
            If Value <> b__RibbonShortcuts Then
                b__RibbonShortcuts = Value

                p_WriteBooleanOption(T_RibbonShortcuts, b__RibbonShortcuts, "")
            End If
        End Set

    End Property
    Private Const B_DefRibbonShortcuts As Boolean = True
    Private Const T_RibbonShortcuts As String = "RibbonShortcuts"

    Private b__WarnBeforeOverwrite As Boolean = True
    Friend Property WarnBeforeOverwrite() As Boolean
        Get
            Return b__WarnBeforeOverwrite
        End Get
        Set(ByVal Value As Boolean)
            If b__WarnBeforeOverwrite <> Value Then
                b__WarnBeforeOverwrite = Value

                p_WriteBooleanOption(T_WarnBeforeOverwrite, b__WarnBeforeOverwrite, "")
            End If
        End Set
    End Property
    Private Const B_DefWarnBeforeOverwrite As Boolean = True
    Private Const T_WarnBeforeOverwrite As String = "WarnBeforeOverwrite"

    Private b__CompatibilityWarnings As Boolean = True
    Friend Property CompatibilityWarnings() As Boolean
        Get
            Return b__CompatibilityWarnings
        End Get
        Set(ByVal Value As Boolean)
            If b__CompatibilityWarnings <> Value Then
                b__CompatibilityWarnings = Value

                p_WriteBooleanOption(T_CompatibilityWarnings, b__CompatibilityWarnings, "")
            End If
        End Set
    End Property
    Private Const B_DefCompatibilityWarnings As Boolean = True
    Private Const T_CompatibilityWarnings As String = "CompatibilityWarnings"

    Private b__FocusWhenSelecting As Boolean = False
    Friend Property FocusWhenSelecting() As Boolean
        Get
            Return b__FocusWhenSelecting
        End Get
        Set(ByVal Value As Boolean)
            If b__FocusWhenSelecting <> Value Then
                b__FocusWhenSelecting = Value

                p_WriteBooleanOption(T_FocusWhenSelecting, b__FocusWhenSelecting, "")
            End If
        End Set
    End Property
    Private Const B_DefFocusWhenSelecting As Boolean = False
    Private Const T_FocusWhenSelecting As String = "FocusWhenSelecting"

    Private b__ShowToolTips As Boolean = True
    Friend Property ShowToolTips() As Boolean
        Get
            Return b__ShowToolTips
        End Get
        Set(ByVal Value As Boolean)
            If b__ShowToolTips <> Value Then
                b__ShowToolTips = Value

                p_WriteBooleanOption(T_ShowToolTips, b__ShowToolTips, "")
            End If
        End Set
    End Property
    Private Const B_DefShowToolTips As Boolean = True
    Private Const T_ShowToolTips As String = "ShowToolTips"

    Private o__frmOptions As frmOptions = Nothing

    Private Const T_DefconRollupCT As String = "DefconRollupCT"
    Private Const T_DefconIncludeFiltered As String = "DefconIncludeFiltered"
    Private Const T_DefconIncludeOrphans As String = "DefconIncludeOrphans"
    Private Const T_DefconIgnoreLegends As String = "DefconIgnoreLegends"
    Private Const T_CustomHelpFile As String = "CustomHelpFile"
    Private Const T_CustomHelpURL As String = "CustomHelpURL"
    Private Const T_CustomVendorHomeURL As String = "CustomVendorHomeURL"
    Private Const T_CustomVendorPurchaseURL As String = "CustomVendorPurchaseURL"

    ''' <summary>
    ''' Initialised with the same defaults the constructor passes to f_ReadBooleanOption, then
    ''' overwritten by the stored value.
    ''' </summary>
    Private b__DefconRollupCT As Boolean = B_DefRollupCT
    Friend Property DefconRollupCT() As Boolean
        Get
            Return b__DefconRollupCT
        End Get
        Set(ByVal Value As Boolean)
            If b__DefconRollupCT <> Value Then
                b__DefconRollupCT = Value

                p_WriteBooleanOption(T_DefconRollupCT, b__DefconRollupCT, "")
            End If
        End Set
    End Property
    Private b__DefconIncludeFiltered As Boolean = B_DefIncludeFiltered
    Friend Property DefconIncludeFiltered() As Boolean
        Get
            Return b__DefconIncludeFiltered
        End Get
        Set(ByVal Value As Boolean)
            If b__DefconIncludeFiltered <> Value Then
                b__DefconIncludeFiltered = Value

                p_WriteBooleanOption(T_DefconIncludeFiltered, b__DefconIncludeFiltered, "")
            End If
        End Set
    End Property
    Private b__DefconIncludeOrphans As Boolean = B_DefIncludeOrphans
    Friend Property DefconIncludeOrphans() As Boolean
        Get
            Return b__DefconIncludeOrphans
        End Get
        Set(ByVal Value As Boolean)
            If b__DefconIncludeOrphans <> Value Then
                b__DefconIncludeOrphans = Value
                p_WriteBooleanOption(T_DefconIncludeOrphans, b__DefconIncludeOrphans, "")
            End If
        End Set
    End Property
    Private b__DefconIgnoreLegends As Boolean = B_DefIgnoreLegends
    Friend Property DefconIgnoreLegends() As Boolean
        Get
            Return b__DefconIgnoreLegends
        End Get
        Set(ByVal Value As Boolean)
            If b__DefconIgnoreLegends <> Value Then
                b__DefconIgnoreLegends = Value
                p_WriteBooleanOption(T_DefconIgnoreLegends, b__DefconIgnoreLegends, "")
            End If
        End Set
    End Property


    'DefconConfiguration behaviours are managed at runtime in MainProcessor in order 
    'to avoid concurrency-based faults if multiple supertasks for the same sheet are
    'simultaneously setting different behaviours
    Private o__DefconBehaviours As clsDefconBehaviours = Nothing
    ''' <summary>
    ''' Created on first read, so Dump with b_Extended, or any caller, gets an instance even after
    ''' Destroy has cleared it.
    ''' </summary>
    Friend ReadOnly Property DefconBehaviours() As clsDefconBehaviours
        Get
            If o__DefconBehaviours Is Nothing Then o__DefconBehaviours = New clsDefconBehaviours
            Return o__DefconBehaviours
        End Get
    End Property

    ''' <summary>
    ''' VB's Or evaluates both sides, so this reads both the URL message and the cached file name
    ''' every time.
    ''' </summary>
    Friend ReadOnly Property CanReadMeFirst() As Boolean
        Get
            Return (ReadMeFirstURL.Length > 0 Or ReadMeFirstFile.Length > 0)
        End Get
    End Property
    ''' <summary>
    ''' Unlike the vendor and help properties below, this message is returned untrimmed.
    ''' </summary>
    Friend ReadOnly Property ReadMeFirstURL() As String
        Get
            Return f_GetMessage(427)
        End Get
    End Property
    ''' <summary>
    ''' The Static local makes the file lookup run once per instance; later calls return the first
    ''' answer even if the file appears or disappears afterwards.
    ''' </summary>
    Friend ReadOnly Property ReadMeFirstFile() As String
        Get
            Static s_File As String = f_ReadMeFirstFile()
            Return s_File
        End Get
    End Property
    ''' <summary>
    ''' Returns the name exactly as message 428 gives it, and only when Utilities.f_LocateFile finds
    ''' a file for it; otherwise the result is empty.
    ''' </summary>
    Private Function f_ReadMeFirstFile() As String
        Dim s_File As String = ""
        Dim s_ReadMe As String = f_GetMessage(428)
        If s_ReadMe.Length > 0 AndAlso Utilities.f_LocateFile(s_ReadMe).Length > 0 Then
            s_File = s_ReadMe
        End If
        Return s_File
    End Function

    ''' <summary>
    ''' True when message 429, built for the current build, yields a non-blank URL.
    ''' </summary>
    Friend ReadOnly Property CanCheckForUpdates() As Boolean
        Get
            Return f_CheckForUpdatesURL().Length > 0
        End Get
    End Property

    ''' <summary>
    ''' Returns -1 when no check could be made, 0 when the build-specific URL answers, and 1 when
    ''' the vendor site answers but that URL does not.
    ''' </summary>
    Friend ReadOnly Property UpdatesAvailable() As Integer
        'test for availability of online updates
        '1st test tests for availability of internet access
        Get
            Static i_Updates As Integer = -1
            ' Only results of 0 or 1 stick in the Static local; while it is still -1, each read
            ' tries the network again.
            If i_Updates < 0 AndAlso CanCheckForUpdates Then
                Dim s_Addin As String = f_GetMessage(420)
                Dim s_URL As String = f_CheckForUpdatesURL()
                ' The vendor home URL (message 420) is probed first, so an unreachable vendor site
                ' leaves the result at -1 instead of reporting 1.
                If s_Addin.Length > 0 AndAlso f_ReadURL(s_Addin) Then
                    'does url exist?
                    If f_ReadURL(s_URL) Then
                        i_Updates = 0
                    Else
                        i_Updates = 1
                    End If
                End If
            End If
            Return i_Updates


        End Get
    End Property
    Private Function f_CheckForUpdatesURL() As String
        ' Dots in the build string become dashes before it is passed to message 429, so a build
        ' like 9.2.1 is given as 9-2-1; the result is trimmed and cached per instance.
        Static s_URL As String = f_GetMessage(429, f_GetPMBuild.Replace(".", "-")).Trim
        Return s_URL
    End Function
    ''' <summary>
    ''' Reports whether a GET to the URL returns a response without throwing; the response is closed
    ''' at once and its body is never read.
    ''' </summary>
    Private Function f_ReadURL(ByVal s_URL As String) As Boolean
        Dim b_Error As Boolean = False
        Dim o_Request As HttpWebRequest = Nothing
        Dim o_Response As HttpWebResponse = Nothing
        o_Request = Nothing
        If s_URL.ToLower.StartsWith("www.") Then s_URL = "http://" & s_URL
        Try
            o_Request = CType(HttpWebRequest.Create(s_URL), HttpWebRequest)
            ' GetResponse throws for error status codes as well as for network failures, so any of
            ' those, or a malformed URL, makes the function return False.
            o_Response = CType(o_Request.GetResponse(), HttpWebResponse)
            b_Error = False

        Catch by_Ex As Exception
            b_Error = True
        End Try

        ' The response is closed even on success so the connection is released.
        If o_Response IsNot Nothing Then
            o_Response.Close()
            o_Response = Nothing
        End If

        If Not o_Request Is Nothing Then
            o_Request = Nothing
        End If
        Return Not b_Error
    End Function
    ''' <summary>
    ''' Each vendor, help and support property reads its numbered message on every call and trims
    ''' surrounding whitespace.
    ''' </summary>
    Friend ReadOnly Property VendorHomeURL() As String
        Get
            Return f_GetMessage(420).Trim
        End Get
    End Property
    Friend ReadOnly Property VendorPurchaseURL() As String
        Get
            Return f_GetMessage(421).Trim
        End Get
    End Property
    Friend ReadOnly Property VendorPurchaseFile() As String
        Get
            Return f_GetMessage(422).Trim
        End Get
    End Property
    Friend ReadOnly Property HelpURL() As String
        Get
            Return f_GetMessage(423).Trim
        End Get
    End Property
    Friend ReadOnly Property HelpFile() As String
        Get
            Return f_GetMessage(424).Trim
        End Get
    End Property
    Friend ReadOnly Property SupportURL() As String
        Get
            Return f_GetMessage(425).Trim
        End Get
    End Property
    Friend ReadOnly Property SupportFile() As String
        Get
            Return f_GetMessage(426).Trim
        End Get
    End Property
    ''' <summary>
    ''' Any failure while adding the pane is passed to p_HandleError with the title, and Nothing is
    ''' returned; the constructor keeps running without an option pane.
    ''' </summary>
    Private Function f_CreateOptionPane(ByVal s_Title As String, ByVal i_HWnd As Integer) As OptionPane
        'create the OptionPane for the new Option Pane project

        Try
            Return m_MindManager.OptionPanes.Add(i_HWnd, s_Title)
        Catch ex As Exception
            p_HandleError("While creating OptionPane", "Title = " & s_Title, ex)
            Return Nothing
        End Try

    End Function
    Private e__GroupRemovalPermission As clsActiveLegends.enumGroupRemovalPermission = clsActiveLegends.enumGroupRemovalPermission.grp_AskMe
    Friend Property GroupRemovalPermission() As clsActiveLegends.enumGroupRemovalPermission
        Get
            Return e__GroupRemovalPermission
        End Get
        Set(ByVal Value As clsActiveLegends.enumGroupRemovalPermission)
            If e__GroupRemovalPermission <> Value Then
                e__GroupRemovalPermission = Value
                p_WriteIntegerOption(T_GroupRemovalPermission, CInt(e__GroupRemovalPermission), "")
            End If
        End Set
    End Property
    Private Const T_GroupRemovalPermission As String = "GroupRemovalPermission"
    Private Const E_DefGroupRemovalPermission As clsActiveLegends.enumGroupRemovalPermission = clsActiveLegends.enumGroupRemovalPermission.grp_AskMe
    ''' <summary>
    ''' Runs when MindManager opens the pane, copying the current property values, not the raw
    ''' fields, into the form's controls.
    ''' </summary>
    Private Sub p_OptionPane_InitializeData(ByVal m_OptionPane As OptionPane) Handles m__OptionPane.InitializeData
        With o__frmOptions
            .chkShowSplash.Checked = ShowSplash
            ' When the splash is forced, the box shows as checked and cannot be changed, which the
            ' Submit handler relies on.
            .chkShowSplash.Enabled = Not (ForceSplash)
            .chkWarnBeforeOverwrite.Checked = WarnBeforeOverwrite
            .chkCompatibilityWarnings.Checked = CompatibilityWarnings
            .chkFocusWhenSelecting.Checked = FocusWhenSelecting
            .chkShowToolTips.Checked = ShowToolTips
            .chkRibbonShortcuts.Checked = RibbonShortcuts

            ' Combo positions are fixed: Always is 0, Never is 1, and grp_AskMe or any other value
            ' is 2.
            Select Case Me.e__GroupRemovalPermission
                Case clsActiveLegends.enumGroupRemovalPermission.grp_Always
                    .cboGroupRemovalPermission.SelectedIndex = 0
                Case clsActiveLegends.enumGroupRemovalPermission.grp_Never
                    .cboGroupRemovalPermission.SelectedIndex = 1
                Case Else
                    .cboGroupRemovalPermission.SelectedIndex = 2
            End Select

            ' The index was clamped to the calendar's range when it was read or set, so it is a
            ' valid position as long as the combo lists one entry per index.
            .cboFYStart.SelectedIndex = FYearIndex
        End With
    End Sub
    ''' <summary>
    ''' Accepts every submission; all range checks happen later in the property setters.
    ''' </summary>
    Private Sub p_OptionPane_ValidateData(ByVal m_OptionPane As OptionPane, ByRef b_IsValid As Boolean) Handles m__OptionPane.ValidateData
        b_IsValid = True
    End Sub
    ''' <summary>
    ''' Copies each control back through its property, so only changed values are written to
    ''' storage.
    ''' </summary>
    Private Sub p_OptionPane_Submit(ByVal m_OptionPane As OptionPane) Handles m__OptionPane.Submit
        Dim b_RibbonChanged As Boolean = False
        With o__frmOptions
            ' While the splash is forced, the box shows checked and is disabled, so the user's own
            ' preference is kept as it was.
            If .chkShowSplash.Enabled Then ShowSplash = .chkShowSplash.Checked
            WarnBeforeOverwrite = .chkWarnBeforeOverwrite.Checked
            CompatibilityWarnings = .chkCompatibilityWarnings.Checked
            FocusWhenSelecting = .chkFocusWhenSelecting.Checked
            ShowToolTips = .chkShowToolTips.Checked
            ' The old value is compared before assigning it, because the setter alone does not
            ' tell the caller whether anything changed.
            If RibbonShortcuts <> .chkRibbonShortcuts.Checked Then
                RibbonShortcuts = .chkRibbonShortcuts.Checked
                b_RibbonChanged = True
            End If

            ' A SelectedIndex of -1, when nothing is selected, is turned into 0 by the FYearIndex
            ' setter.
            FYearIndex = .cboFYStart.SelectedIndex

            ' The reverse of the InitializeData mapping; an unselected combo (-1) also falls back
            ' to grp_AskMe.
            Select Case .cboGroupRemovalPermission.SelectedIndex
                Case 0
                    GroupRemovalPermission = clsActiveLegends.enumGroupRemovalPermission.grp_Always
                Case 1
                    GroupRemovalPermission = clsActiveLegends.enumGroupRemovalPermission.grp_Never
                Case Else
                    GroupRemovalPermission = clsActiveLegends.enumGroupRemovalPermission.grp_AskMe
            End Select
        End With
        ' The ribbon tab group is rebuilt once, after all values are stored, and only when the
        ' shortcut setting actually changed.
        If b_RibbonChanged Then p_CreateTabGroup()
    End Sub

    ''' <summary>
    ''' Each bitmap is loaded on its first read by the matching property below and disposed only in
    ''' Destroy.
    ''' </summary>
    Private o__picConfigure As Bitmap = Nothing
    Private o__picActive As System.Drawing.Bitmap = Nothing
    Private o__picUpdate As Bitmap = Nothing
    Private o__picAuto As Bitmap = Nothing
    Private o__picAbout As Bitmap = Nothing
    Private o__picHelp As Bitmap = Nothing


    ''' <summary>
    ''' The file name comes from a numbered message; if f_BitmapFromFile gives Nothing, nothing is
    ''' cached and the next read tries again.
    ''' </summary>
    Friend ReadOnly Property PicActive() As Bitmap
        Get
            If o__picActive Is Nothing Then o__picActive = f_BitmapFromFile(f_GetMessage(111))
            Return o__picActive
        End Get
    End Property

    Friend ReadOnly Property PicUpdate() As Bitmap
        Get
            If o__picUpdate Is Nothing Then o__picUpdate = f_BitmapFromFile(f_GetMessage(121))
            Return o__picUpdate
        End Get
    End Property

    Friend ReadOnly Property PicAuto() As Bitmap
        Get
            If o__picAuto Is Nothing Then o__picAuto = f_BitmapFromFile(f_GetMessage(131))
            Return o__picAuto
        End Get
    End Property

    Friend ReadOnly Property PicConfigure() As Bitmap
        Get
            If o__picConfigure Is Nothing Then o__picConfigure = f_BitmapFromFile(f_GetMessage(141))
            Return o__picConfigure
        End Get
    End Property

    Friend ReadOnly Property PicAbout() As Bitmap
        Get
            If o__picAbout Is Nothing Then o__picAbout = f_BitmapFromFile(f_GetMessage(151))
            Return o__picAbout
        End Get
    End Property

    Friend ReadOnly Property PicHelp() As Bitmap
        Get
            If o__picHelp Is Nothing Then o__picHelp = f_BitmapFromFile(f_GetMessage(161))
            Return o__picHelp
        End Get
    End Property
    Private Const T_FYearIndex As String = "FYIndex"
    Private Const N_DefFYearIndex As Integer = 0
    ''' <summary>
    ''' The fiscal-year start index, stored under FYIndex and bounded by the calendar's highest
    ''' index.
    ''' </summary>
    Friend Property FYearIndex() As Integer
        Get
            Return i__FYearIndex
        End Get
        Set(ByVal value As Integer)
            If i__FYearIndex <> value Then
                ' A new calendar, so that the fiscal dates follow the new start at once.
                p_DestroyCalendar()
                p_RefreshCalendar()
                ' The new calendar's bound is checked after the refresh, and an out-of-range value
                ' becomes 0; if FYearHighestIndex were 11, a value of 12 or -1 would be stored as
                ' 0.
                If value < 0 Or value > o_Calendar.FYearHighestIndex Then value = 0
                i__FYearIndex = value
                p_WriteIntegerOption(T_FYearIndex, i__FYearIndex, "")
            End If
        End Set
    End Property
    Private i__FYearIndex As Integer = 0
    ''' <summary>
    ''' Builds a text listing of the option values, each starting with the %n% marker; the Defcon
    ''' values and the behaviour dump appear only when b_Extended is True.
    ''' </summary>
    Friend Overloads Function Dump(ByVal s_Prefix As String, ByVal b_Extended As Boolean) As String
        Dim _Options As String = ""
        With Me
            _Options &= f_Format("%n%ShowSplash = %1%", .ShowSplash.ToString)
            _Options &= f_Format("%n%ForceSplash = %1%", .ForceSplash.ToString)
            _Options &= f_Format("%n%ShowHotListButtons = %1%", .ShowHotListButtons.ToString)
            _Options &= f_Format("%n%ShowToolTips = %1%", .ShowToolTips.ToString)
            _Options &= f_Format("%n%WarnBeforeOverwrite = %1%", .WarnBeforeOverwrite.ToString)
            _Options &= f_Format("%n%CompatibilityWarnings = %1%", .CompatibilityWarnings.ToString)
            _Options &= f_Format("%n%StrictBehaviours = %1%", .StrictBehaviours.ToString)
            If b_Extended Then
                _Options &= f_Format("%n%DefconRollupCT = %1%", .DefconRollupCT.ToString)
                _Options &= f_Format("%n%DefconIncludeFiltered = %1%", .DefconIncludeFiltered.ToString)
                _Options &= f_Format("%n%DefconIncludeOrphans = %1%", .DefconIncludeOrphans.ToString)
                _Options &= f_Format("%n%DefconIgnoreLegends = %1%", .DefconIgnoreLegends.ToString)
                ' Reading DefconBehaviours here creates an empty instance if none exists yet.
                _Options &= f_Format("%n%Default Configuration Group Behaviours%n%%1%", .DefconBehaviours.Dump(s_Prefix, True))
            End If

        End With
        ' s_Prefix is placed once in front of the whole listing, not before each entry.
        Return f_Format("%1%%2%", s_Prefix, _Options)
    End Function
End Class

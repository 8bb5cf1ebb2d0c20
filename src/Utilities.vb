Imports System.Math
Imports System.IO
Imports System.Text
Imports System.Globalization.CultureInfo
Imports System.Reflection.Assembly
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports PowerMarkersMM9.My.Resources.Resources
Imports PowerMarkersMM9.Commons
Imports PowerMarkersMM9.clsTracePane

#Region "Classes & Data"
'MODULE-WIDE OBJECTS
Friend Module Utilities

#Region "Constants"
    '-----------------------------------------------------------------------
    'MESSAGES
    Friend Const I_MessageCount As Integer = 600 'Note: this will change as we refine the messages file

    'Key for all error messages
    Friend Const T_ErrorMarker As String = "!"
#End Region

#Region "Declarations"
    'Button size control properties
    Friend Const K_ButtonWidth As Integer = 85
    Friend Const K_ButtonHeight As Integer = 24

    'Padding control
    Friend Const K_FormPadding As Integer = 10
    Friend Const K_PanePadding As Integer = 6

    'Per-document default settings
    Friend B_DefActiveMode As Boolean = False
    Friend B_DefAutoMode As Boolean = False
    Friend B_DefRollupCT As Boolean = False
    Friend B_DefIncludeFiltered As Boolean = False
    Friend B_DefIncludeOrphans As Boolean = True
    Friend B_DefIgnoreLegends As Boolean = True
    Friend B_DefTreeViewEditing As Boolean = False
    Friend B_DefHideCompletedTasks As Boolean = False
    Friend B_DefHasCustomConfig As Boolean = False

    'Image names
    Friend Const T_SmallImagePrefix As String = "16_"
    Friend Const T_LargeImagePrefix As String = "32_"
    Friend Const T_FillColourImage As String = "fillcolor_16"
    Friend Const T_FontColourImage As String = "fontcolor_16"
    Friend Const T_ResourceImage As String = "resource_16"
    Friend Const T_LabelImage As String = "label_16"

    'Message placeholders
    Friend Const T_LF As String = "%lf%"
    Friend Const T_CR As String = "%cr%"
    Friend Const T_CRLF As String = "%n%"
    Friend Const T_REG As String = "%reg%"
    Friend Const T_TM As String = "%tm%"
    Friend Const T_CPR As String = "%copy%"

    'Separators and templates
    Friend Const T_LineSep As String = "------------------------"
    Friend Const T_GroupNameTemplate As String = "%1%%2%"
    Friend Const T_SigSep1 As String = "/"
    Friend Const T_SigSep2 As String = "$"
    Friend Const T_ListSep As String = ","
    Friend Const T_NoIndex As String = "Nan"
    ''' <summary>
    ''' Same value as the failure result of f_IndexToPercentCompleteValue and
    ''' f_PercentNameToPercent.
    ''' </summary>
    Friend Const N_NoPercent As Integer = -1
    Friend Const T_ResourceSep1 As String = ","
    Friend Const T_ResourceSep2 As String = ";"
    Friend Const T_SwatchImage As String = "swatch_16"

    'Document attributes
    Friend Const T_AddInNameSpace As String = "PowerMarkers"
    Friend Const T_SigListAttr As String = "SignatureList"
    Friend Const T_ActiveModeAttr As String = "ActiveMode"
    Friend Const T_AutoModeAttr As String = "AutoMode"
    Friend Const T_RollupCTAttr As String = "RollupCT"
    Friend Const T_IncludeFilteredAttr As String = "IncludeFiltered"
    Friend Const T_IncludeOrphansAttr As String = "IncludeOrphans"
    Friend Const T_IgnoreLegendsAttr As String = "IgnoreLegends"
    Friend Const T_TreeViewEditingAttr As String = "EditFromTreeview"
    Friend Const T_HideCompletedTasksAttr As String = "HideCompletedTasks"
    Friend Const T_PackedTopicAttr As String = "PackedTopic."
    Friend Const T_HasCustomConfig As String = "HasCustomConfig"

    'Group name suffixes and prefixes
    Friend Const T_SuffixHotListOnly As String = "*"
    Friend Const T_SuffixOrderForwards As String = "+"
    Friend Const T_SuffixOrderReverse As String = "-"
    Friend Const T_SuffixCombining As String = "="
    Friend Const T_PrefixShowLegend As String = "#"

    'Global objects
    Friend m_MindManager As Mindjet.MindManager.Interop.Application = Nothing 'Our MindManager app object
    Friend s_LogFile As String = "" 'Name of our log file
    Friend s_LogDir As String = "" 'Stores My Documents directory for log file append
    Friend s_Messages() As String = {""} 'Global messages string array
    Private s_DefaultMsg As String = "Messages file not loaded" 'Default message when read fails
    Friend o_Options As clsOptions 'The PowerMarkers options class
    Friend o_PerUserInit As clsPerUserInit 'The "new moot" per-user initialiser
    Friend o_Maps As clsMaps = Nothing 'Initialised object is the "safe array" pointer for all PowerMarkers map data
    Friend o_Trace As clsTracePane = Nothing 'Initialised object is the pointer for the Trace show
    Friend o_frmSplash As frmSplash = Nothing 'Stores this add-in's splash form
    Friend o_frmProgress As frmProgress = Nothing 'Stores this add-in's progress form
    Friend o_frmOverwrite As frmOverwrite = Nothing 'Stores this add-in's overwrite form
    Friend o_frmCompatibility As frmCompatibility = Nothing 'Form used for creating office compatibility images
    Friend o_frmDatePicker As frmDatePicker = Nothing 'Form used for modifying the task dates
    Friend o_HotListPane As clsHotListPane = Nothing 'Hotlist pane UI
    Friend o_ActiveLegends As clsActiveLegends = Nothing 'Hotlist legend pane UI

    'Application/library versions (these are not hard to get at
    ' in the MM8 OM, but they are next-to-impossible to get at
    ' the MM9 OM without locking up on the .Version property)
    Friend s_MMVersion As String = ""
    Friend s_MMEdition As String = ""
    Friend s_MMOMVersion As String = ""

    ''' <summary>
    ''' Created on first use by f_Random.
    ''' </summary>
    Private o_Random As Random 'A System.Random object used to generate random numbers

    'Control strip stuff
    Private i_ControlStripURIs As Integer = -1 'Unintialized state
    ''' <summary>
    ''' Starts empty and is filled on first use by f_HasControlStripType.
    ''' </summary>
    Private s_ControlStripURIs(-1) As String
    ''' <summary>
    ''' Each group type number appears once; type 8 is not in this order.
    ''' </summary>
    Friend e_GroupTypeOrder() As Mindjet.MindManager.Interop.MmMapMarkerGroupType = _
        {Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPriority, _
         Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPercentage, _
         Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTag, _
         Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon, _
         Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel, _
         Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon, _
         Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeResource, _
         Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor, _
         Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeFontColor}

    'Percent complete methods
    Friend i_PercentCompleteValues() As Integer = {0, 10, 25, 35, 50, 65, 75, 90, 100}
    ''' <summary>
    ''' Maps a percent value from 0 to 100, used as the array index, to a completion icon index
    ''' from 0 to 8. The bands are 1-15 to 1, 16-30 to 2, 31-44 to 3, 45-56 to 4, 57-69 to 5,
    ''' 70-84 to 6 and 85-99 to 7. Only 0 maps to 0 and only 100 maps to 8. For example, 42%
    ''' gives index 3, which f_IndexToPercentCompleteValue turns into 35. The array must keep
    ''' exactly 101 entries.
    ''' </summary>
    Friend i_PercentIndexes() As Integer = _
    {0, _
     1, 1, 1, 1, 1, 1, 1, 1, 1, _
     1, 1, 1, 1, 1, 1, _
     2, 2, 2, 2, 2, 2, 2, 2, 2, _
     2, 2, 2, 2, 2, 2, _
     3, 3, 3, 3, 3, 3, 3, 3, 3, _
     3, 3, 3, 3, 3, _
     4, 4, 4, 4, 4, 4, 4, 4, 4, _
     4, 4, 4, _
     5, 5, 5, 5, 5, 5, 5, 5, 5, _
     5, 5, 5, 5, _
     6, 6, 6, 6, 6, 6, 6, 6, 6, _
     6, 6, 6, 6, 6, 6, _
     7, 7, 7, 7, 7, 7, 7, 7, 7, _
     7, 7, 7, 7, 7, 7, _
     8}

    ''' <summary>
    ''' Entries line up by position with i_PercentCompleteValues.
    ''' </summary>
    Friend s_PercentCompleteNames() As String = _
        {"TaskCompleteIcon-0", "TaskCompleteIcon-1", "TaskCompleteIcon-2", _
         "TaskCompleteIcon-3", "TaskCompleteIcon-4", "TaskCompleteIcon-5", _
         "TaskCompleteIcon-6", "TaskCompleteIcon-7", "TaskCompleteIcon-8"}

    'Priority methods
    Friend e_PriorityEnums() As Mindjet.MindManager.Interop.MmTaskPriority = _
        {Mindjet.MindManager.Interop.MmTaskPriority.mmTaskPriority1, _
         Mindjet.MindManager.Interop.MmTaskPriority.mmTaskPriority2, _
         Mindjet.MindManager.Interop.MmTaskPriority.mmTaskPriority3, _
         Mindjet.MindManager.Interop.MmTaskPriority.mmTaskPriority4, _
         Mindjet.MindManager.Interop.MmTaskPriority.mmTaskPriority5, _
         Mindjet.MindManager.Interop.MmTaskPriority.mmTaskPriority6, _
         Mindjet.MindManager.Interop.MmTaskPriority.mmTaskPriority7, _
         Mindjet.MindManager.Interop.MmTaskPriority.mmTaskPriority8, _
         Mindjet.MindManager.Interop.MmTaskPriority.mmTaskPriority9}

    ''' <summary>
    ''' Entries line up by position with e_PriorityEnums.
    ''' </summary>
    Friend s_PriorityNames() As String = _
        {"TaskPriorityIcon-1", "TaskPriorityIcon-2", "TaskPriorityIcon-3", _
         "TaskPriorityIcon-4", "TaskPriorityIcon-5", "TaskPriorityIcon-6", _
         "TaskPriorityIcon-7", "TaskPriorityIcon-8", "TaskPriorityIcon-9"}

    'File prefix methods
    Friend s_NonFilePrefixes() As String = {"http:", "https:", "ftp:", "telnet:", "mailto:"}
    Friend s_WebLinkPrefixes() As String = {"http:", "https:", "ftp:", "telnet:"}
    Friend s_EmailLinkPrefixes() As String = {"mailto:"}

#End Region

#Region "Enumerations"
    'recManagedBehaviour. Objects of this type can be passed via a Mindmanager structure variant
    Friend Enum enumManagedBehaviour
        ''' <summary>
        ''' mgb_Any is 0, the value of an unassigned variable of this type.
        ''' </summary>
        mgb_Any
        mgb_Unmanaged
        mgb_HotListOnly
        mgb_OrderForwards
        mgb_OrderReverse
        mgb_Combining
        mgb_Averaging
    End Enum

    'Events from MM9
    Friend Enum enumTopicChangedEvent
        tce_None
        tce_Selected
        tce_Modified
        tce_Deleted
        tce_Inserted
    End Enum

    'Improved "three state" boolean
    Friend Enum enumExtendedBoolean
        ''' <summary>
        ''' exb_Neither is 0, the value of an unassigned variable of this type.
        ''' </summary>
        exb_Neither
        exb_False
        exb_True
    End Enum
#End Region

#Region "Percent Complete"
    'PERCENT COMPLETED METHODS
    '-------------------------------------------------------------------------
    Friend Function f_IndexToPercentCompleteValue(ByVal i_Index As Integer) As Integer
        'Given the index of a built-in task completion icon, return the percent completed value
        Dim i_Percent As Integer = -1
        ' Out-of-range indexes return -1, the same value as N_NoPercent.
        If i_Index >= LBound(i_PercentCompleteValues) And i_Index <= UBound(i_PercentCompleteValues) Then
            i_Percent = i_PercentCompleteValues(i_Index)
        End If
        Return i_Percent
    End Function 'f_IndexToPercentCompleteValue

    Friend Function f_IndexToPercentCompleteName(ByVal i_Index As Integer) As String
        'Given the index of a built-in task completion icon, return the icon name
        'Return: Icon name or if error, a null string
        Dim s_Name As String = ""
        If i_Index >= LBound(s_PercentCompleteNames) And i_Index <= UBound(s_PercentCompleteNames) Then
            s_Name = s_PercentCompleteNames(i_Index)
        End If
        Return s_Name
    End Function 'f_IndexToPercentCompleteName

    Friend Function f_PercentCompleteValueToIndex(ByVal i_Percent As Integer) As Integer
        'Given the percent value of a built-in task completion icon, return the Knowledge Base index
        'Note this Function returns an index in order to be able to find the original icon at the same
        ' point in the Knowledge Base regardless of what language it is in
        Dim i_Index As Integer = N_NoIndex 'Assume failure
        ' Valid input is 0 to 100; anything else gives -9999.
        If i_Percent >= LBound(i_PercentIndexes) And i_Percent <= UBound(i_PercentIndexes) Then
            i_Index = i_PercentIndexes(i_Percent)
        End If
        Return i_Index
    End Function 'f_PercentCompleteValueToIndex

    Friend Function f_PercentNameToPercent(ByVal s_Name As String) As Integer
        'Given the percent name of a built-in task completion icon, return the Knowledge Base value
        'Return: Icon percent, -1 if the name is not a completion name (Note 1740)
        Dim i_Index As Integer
        Dim i_Percent As Integer = -1
        For i_Index = LBound(s_PercentCompleteNames) To UBound(s_PercentCompleteNames)
            ' The match is exact and case-sensitive; an unknown name gives -1.
            If s_Name = s_PercentCompleteNames(i_Index) Then
                i_Percent = i_PercentCompleteValues(i_Index)
                Exit For
            End If
        Next i_Index
        Return i_Percent
    End Function 'f_PercentNameToPercent
#End Region

#Region "Priority"
    'TASK PRIORITY METHODS
    '-------------------------------------------------------------------------
    Friend Function f_IndexToPriorityEnum(ByVal i_Index As Integer) As Mindjet.MindManager.Interop.MmTaskPriority
        'Given the index of a built-in task completion icon, return the task priority enum
        Dim e_Priority As Mindjet.MindManager.Interop.MmTaskPriority = Mindjet.MindManager.Interop.MmTaskPriority.mmTaskPriorityNone
        ' Index 0 to 8 maps to priority 1 to 9. Out of range gives 0, which is not one of the
        ' listed priorities.
        If i_Index >= LBound(e_PriorityEnums) And i_Index <= UBound(e_PriorityEnums) Then
            e_Priority = e_PriorityEnums(i_Index)
        End If
        Return e_Priority
    End Function 'f_IndexToPriorityEnum

    Friend Function f_IndexToPriorityName(ByVal i_Index As Integer) As String
        'Given the index of a built-in task completion image, return the image name
        'Return: Image name or if error, a null string
        Dim s_Name As String = ""
        If i_Index >= LBound(s_PriorityNames) And i_Index <= UBound(s_PriorityNames) Then
            s_Name = s_PriorityNames(i_Index)
        End If
        Return s_Name
    End Function 'f_IndexToPriorityName

    Friend Function f_PriorityNameToPriority(ByVal s_Name As String) As Mindjet.MindManager.Interop.MmTaskPriority
        'Given the priority name of a built-in task priority icon, return the enum value
        'Params: s_Name = The name of the Priority icon to look up
        'Return: Priority enumeration, 0 if the name is not a priority name
        Dim i_Index As Integer
        Dim e_Priority As Mindjet.MindManager.Interop.MmTaskPriority = Mindjet.MindManager.Interop.MmTaskPriority.mmTaskPriorityNone
        For i_Index = LBound(s_PriorityNames) To UBound(s_PriorityNames)
            ' The match is exact and case-sensitive; an unknown name gives 0.
            If s_Name = s_PriorityNames(i_Index) Then
                e_Priority = e_PriorityEnums(i_Index)
                Exit For
            End If
        Next i_Index
        Return e_Priority
    End Function 'f_PriorityNameToPriority

    Friend Function f_PriorityEnumToIndex(ByVal e_Priority As Mindjet.MindManager.Interop.MmTaskPriority) As Integer
        'Given the enumeration of a built-in task priority icon, return the Knowledge Base index
        'Params: e_Priority = The Priority value
        'Return:   The Knowledge Base index or -9999
        Dim i_Index As Integer
        Dim i_Value As Integer = N_NoIndex
        For i_Index = LBound(e_PriorityEnums) To UBound(e_PriorityEnums)
            ' Returns the position, so priority 1 gives 0; 0 or any unlisted value gives
            ' -9999.
            If e_Priority = e_PriorityEnums(i_Index) Then
                i_Value = i_Index
                Exit For
            End If
        Next i_Index
        Return i_Value
    End Function 'f_PriorityEnumToIndex
#End Region

#Region "Resources"
    Friend Function f_GetMMVersion() As String
        'Get the correct MindManager version
        If s_MMVersion.Length = 0 Then
            s_MMVersion = m_MindManager.Version
        End If
        Return s_MMVersion
    End Function 'f_GetMMVersion

    Friend Function f_GetPMEdition() As String
        'Get the correct PowerMarkers edition
        Return o_Options.License.EditionAsString
    End Function 'f_GetPMEdition

    Friend Function f_GetPMVersion() As String
        'Get the correct PowerMarkers version
        Return GetExecutingAssembly.GetName().Version.Major.ToString & "." & GetExecutingAssembly.GetName().Version.Minor.ToString
    End Function 'f_GetPMVersion

    Friend Function f_GetPMBuild() As String
        Return GetExecutingAssembly.GetName().Version.Major.ToString & "." & GetExecutingAssembly.GetName().Version.Minor.ToString & "." & GetExecutingAssembly.GetName().Version.Build.ToString
    End Function 'f_GetPMBuild

    Friend Function f_GetMMTargetVersion() As String
        'Get the version of MindManager this was compiled against
        'Called by Settings::Help::About string substution
        Return "9"
    End Function 'f_GetMMTargetVersion

    Friend Function f_GetMMEdition() As String
        'Get the correct MindManager edition
        'Called by Settings:Help:About string substution
        If s_MMEdition.Length = 0 Then
            ' Always the same text, with a trailing space.
            s_MMEdition = "MindManager "
        End If
        Return s_MMEdition
    End Function 'f_GetMMEdition

    Friend Function f_GetMMOMVersion() As String
        'Get the correct MindManager Object Model version
        If s_MMOMVersion.Length = 0 Then
            s_MMOMVersion = m_MindManager.ObjectModelVersion
        End If
        Return s_MMOMVersion
    End Function 'f_GetMMOMVersion

    Friend Function f_GetMMLocalLibraryDirectory() As String
        'Called by Settings::Help::About string substution
        Dim s_Directory As String = ""
        Dim m_RegKey As RegistryKey
        Try
            ' Read from the current user's hive. A missing key, a missing value or a read
            ' error gives "".
            m_RegKey = Registry.CurrentUser.OpenSubKey("Software\Mindjet\MindManager\9\Settings")
            If Not m_RegKey Is Nothing Then
                s_Directory = CStr(m_RegKey.GetValue("LocalLibraryDirectory", ""))
                m_RegKey.Close()
                m_RegKey = Nothing
            End If
        Catch ex As Exception
            s_Directory = "" 'Assume we can't read that registry location
        End Try
        Return s_Directory
    End Function 'f_GetMMLocalLibraryDirectory

    Friend Function f_GetWindowsLanguageName() As String
        'Called by Settings::Help::About string substution
        Return CurrentCulture.ThreeLetterWindowsLanguageName
    End Function 'f_GetWindowsLanguageName

    Friend Function f_GetMMResourceLanguage() As String
        'Get the correct MindMager resource language
        'Called by Settings::Help::About string substution
        Dim s_Language As String = ""
        Dim m_RegKey As RegistryKey
        Try
            ' Read from the local machine hive. A missing key, a missing value or a read error
            ' gives "".
            m_RegKey = Registry.LocalMachine.OpenSubKey("Software\Mindjet\MindManager\9\Settings")
            If Not m_RegKey Is Nothing Then
                s_Language = CStr(m_RegKey.GetValue("ResourceLanguage", ""))
                m_RegKey.Close()
                m_RegKey = Nothing
            End If
        Catch ex As Exception
            s_Language = "" 'Return null
        End Try
        Return s_Language
    End Function 'f_GetMMResourceLanguage

    Friend Sub p_DotNetReport(ByVal e_TraceLevel As enumTraceLevel)
        Dim m_RegKey As RegistryKey = Nothing

        'Report what version of .Net THIS program was compiled for, and what version is actually running
        p_Trace(e_TraceLevel, "Microsoft .Net Framework v%v% requested by manifest".Replace("%v%", GetExecutingAssembly.ImageRuntimeVersion))
        ' The detectors share m_RegKey by reference, and each one assigns it. The key each one
        ' leaves is closed before the next, and the last one below.
        p_Trace(e_TraceLevel, f_DetectDotNet10(m_RegKey, "Microsoft .Net Framework v%v% installed", "Microsoft .Net Framework v%v% not found"))
        If m_RegKey IsNot Nothing Then m_RegKey.Close()
        p_Trace(e_TraceLevel, f_DetectDotNet11(m_RegKey, "Microsoft .Net Framework v%v% installed", "Microsoft .Net Framework v%v% not found"))
        If m_RegKey IsNot Nothing Then m_RegKey.Close()
        p_Trace(e_TraceLevel, f_DetectDotNet20(m_RegKey, "Microsoft .Net Framework v%v% installed", "Microsoft .Net Framework v%v% not found"))
        If m_RegKey IsNot Nothing Then m_RegKey.Close()
        p_Trace(e_TraceLevel, f_DetectDotNet30(m_RegKey, "Microsoft .Net Framework v%v% installed", "Microsoft .Net Framework v%v% not found"))
        If m_RegKey IsNot Nothing Then m_RegKey.Close()
        p_Trace(e_TraceLevel, f_DetectDotNet35(m_RegKey, "Microsoft .Net Framework v%v% installed", "Microsoft .Net Framework v%v% not found"))

        If Not m_RegKey Is Nothing Then
            m_RegKey.Close()
            m_RegKey = Nothing
        End If

        ' GetSystemVersion reports the runtime actually loaded, which can differ from the
        ' manifest line above.
        p_Trace(e_TraceLevel, "Microsoft .Net Framework v%v% is running".Replace("%v%", System.Runtime.InteropServices.RuntimeEnvironment.GetSystemVersion))
    End Sub 'p_DotNetReport

    Private Function f_DetectDotNet10(ByRef o_RegKey As Microsoft.Win32.RegistryKey, ByVal s_Found As String, ByVal s_NotFound As String) As String
        'See if we have .Net 1.0 installed or not
        'Returns a representation string to display in the trace pane
        Dim s_Version As String = "1.0"
        Dim b_Found As Boolean = False
        Try
            o_RegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\.NETFramework\policy\v1.0", False)
            If Not o_RegKey Is Nothing Then
                ' A missing value makes GetValue return Nothing and ToString throw, which the
                ' Catch reports as not found.
                If o_RegKey.GetValue("3705").ToString = "3321-3705" Then
                    s_Version = "1.0.3705"
                    b_Found = True
                End If
            End If
        Catch ex As Exception
            b_Found = False 'We expect failure to read the 'not installed' registry location
        End Try
        ' IIf evaluates both strings, and b_Found only picks one. When the framework is not
        ' found, the message shows the short version text, such as "1.0".
        Return IIf(b_Found, s_Found.Replace("%v%", s_Version), s_NotFound.Replace("%v%", s_Version)).ToString
    End Function 'f_DetectDotNet10

    Private Function f_DetectDotNet11(ByRef o_RegKey As Microsoft.Win32.RegistryKey, ByVal s_Found As String, ByVal s_NotFound As String) As String
        'See if we have .Net 1.1 installed or not
        'Returns a representation string to display in the trace pane
        Dim s_Version As String = "1.1"
        Dim b_Found As Boolean = False
        Try
            o_RegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v1.1.4322", False)
            If Not o_RegKey Is Nothing Then
                If CInt(o_RegKey.GetValue("Install")) = 1 Then
                    s_Version = "1.1.4322"
                    b_Found = True
                End If
            End If
        Catch ex As Exception
            b_Found = False 'We expect failure to read the 'not installed' registry location
        End Try
        Return IIf(b_Found, s_Found.Replace("%v%", s_Version), s_NotFound.Replace("%v%", s_Version)).ToString
    End Function 'f_DetectDotNet11

    Private Function f_DetectDotNet20(ByRef o_RegKey As Microsoft.Win32.RegistryKey, ByVal s_Found As String, ByVal s_NotFound As String) As String
        'See if we have .Net 2.0 installed or not
        'Returns a representation string to display in the trace pane
        Dim s_Version As String = "2.0"
        Dim b_Found As Boolean = False
        Try
            o_RegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v2.0.50727", False)
            If Not o_RegKey Is Nothing Then
                If CInt(o_RegKey.GetValue("Install")) = 1 Then
                    s_Version = "2.0.50727"
                    b_Found = True
                End If
            End If
        Catch ex As Exception
            b_Found = False 'We expect failure to read the 'not installed' registry location
        End Try
        Return IIf(b_Found, s_Found.Replace("%v%", s_Version), s_NotFound.Replace("%v%", s_Version)).ToString
    End Function 'f_DetectDotNet20

    Private Function f_DetectDotNet30(ByRef o_RegKey As Microsoft.Win32.RegistryKey, ByVal s_Found As String, ByVal s_NotFound As String) As String
        'See if we have .Net 3.0 installed or not
        'Returns a representation string to display in the trace pane
        Dim s_Version As String = "3.0"
        Dim b_Found As Boolean = False
        Try
            o_RegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v3.0\Setup", False)
            If Not o_RegKey Is Nothing Then
                If CInt(o_RegKey.GetValue("InstallSuccess")) = 1 Then
                    ' When the framework is found, the registry's Version text replaces "3.0"
                    ' in the message.
                    s_Version = o_RegKey.GetValue("Version").ToString
                    b_Found = True
                End If
            End If
        Catch ex As Exception
            b_Found = False 'We expect failure to read the 'not installed' registry location
        End Try
        Return IIf(b_Found, s_Found.Replace("%v%", s_Version), s_NotFound.Replace("%v%", s_Version)).ToString
    End Function 'f_DetectDotNet30

    Private Function f_DetectDotNet35(ByRef o_RegKey As Microsoft.Win32.RegistryKey, ByVal s_Found As String, ByVal s_NotFound As String) As String
        'See if we have .Net 3.5 installed or not
        'Returns a representation string to display in the trace pane
        Dim s_Version As String = "3.5"
        Dim b_Found As Boolean = False
        Try
            o_RegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v3.5", False)
            If Not o_RegKey Is Nothing Then
                If CInt(o_RegKey.GetValue("Install")) = 1 Then
                    'Read the specific version from the user agent 'Post Platform' key
                    o_RegKey.Close()
                    o_RegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Internet Settings\5.0\User Agent\Post Platform", False)
                    If Not o_RegKey Is Nothing Then
                        ' Without a Version value the framework is still found, as plain 3.5.
                        s_Version = o_RegKey.GetValue("Version", s_Version).ToString
                        b_Found = True
                    End If
                End If
            End If
        Catch ex As Exception
            b_Found = False 'We expect failure to read the 'not installed' registry location
        End Try
        Return IIf(b_Found, s_Found.Replace("%v%", s_Version), s_NotFound.Replace("%v%", s_Version)).ToString
    End Function 'f_DetectDotNet35
#End Region

#Region "Messages"
    Friend Function f_LocateFile(ByVal s_Path As String) As String
        'Find a file trying several standard locations for relative directories
        'Params:  s_Path = The path to the file. No matter if absolute or relative, add-in directory will be tried to
        'Returns: A valid and presumably readable path to the file, or an empty string on fail
        Dim s_FoundPath As String = s_Path
        If s_FoundPath.Length > 0 Then
            Try
                If Not File.Exists(s_FoundPath) Then
                    ' f_GetAssemblyPath is joined with no separator added. The search order is
                    ' the path as given, then the add-in directory, then its Lang and Help
                    ' subfolders, and the first existing file wins. An empty path returns "".
                    s_FoundPath = Path.GetFullPath(f_GetAssemblyPath & s_Path)
                    If Not File.Exists(s_FoundPath) Then
                        s_FoundPath = Path.GetFullPath(f_GetAssemblyPath & "Lang" & "\" & s_Path)
                        If Not File.Exists(s_FoundPath) Then
                            s_FoundPath = Path.GetFullPath(f_GetAssemblyPath & "Help" & "\" & s_Path)
                            If Not File.Exists(s_FoundPath) Then
                                s_FoundPath = ""
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ' A path that GetFullPath rejects shows the user an error box, and the result
                ' is "".
                p_HandleError("While locating a file " & s_FoundPath, s_Path, ex)
                s_FoundPath = ""
            End Try
        End If
        Return s_FoundPath
    End Function 'f_LocateFile

    Friend Function f_LoadMessages() As String
        'Load a set of messages from an Ini file
        'Returns: A string containing any errors incurred while loading
        '         This could be a path or file read error
        '         This is NOT the name of the messages being loaded
        Dim s_Message As String = ""
        Dim m_Stream As StreamReader
        Dim s_Read As String
        Dim s_Path As String
        Dim i As Integer
        Dim i_Messages As Integer = 0

        'empty the messages collection
        s_Messages = Nothing
        ' ReDim gives slots 0 to I_MessageCount, but f_ParseMessage fills only 0 to
        ' I_MessageCount - 1. The last slot therefore always stays Nothing and reads as
        ' undefined.
        ReDim s_Messages(I_MessageCount)
        For i = 0 To I_MessageCount - 1
            s_Messages(i) = Nothing
        Next i

        'Read the default message set first
        s_Path = f_LocateFile(T_MessagesFile)
        If s_Path.Length = 0 Then
            'Default message can't be read: fail out, leaving them all null
            s_Path = "OFF"
            s_Message = f_Error("Messages not found: " & T_MessagesFile & " (DEBUG " & s_Path & ")")
        Else
            'The default message is the "last ditch" message used when reading the INI file fails,
            ' NOT the message you get if your message ID is not in the file.
            s_DefaultMsg = ""
            s_Message = "%1% messages read from " & s_Path
            ' The third argument lets a byte order mark in the file override UTF-7. Read
            ' errors are not caught here and reach the caller, after the file is closed.
            m_Stream = New StreamReader(s_Path, Encoding.UTF7, True)
            Try
                s_Read = m_Stream.ReadLine
                Do While Not s_Read Is Nothing
                    ' f_ParseMessage returns 1 for each accepted line. A duplicated message number
                    ' is therefore counted twice, and its later line wins.
                    i_Messages += f_ParseMessage(s_Read)
                    s_Read = m_Stream.ReadLine
                Loop
            Finally
                m_Stream.Close()
            End Try
            m_Stream = Nothing
            s_Message = s_Message.Replace("%1%", CStr(i_Messages))
        End If
        Return s_Message
    End Function 'f_LoadMessages

    Friend Function f_ParseMessage(ByVal s_Line As String) As Integer
        'Parse a single ini file line looking for message definitions
        'Params: s_Line = The string to parse
        'Return: 1 for success (process message counter) else 0 for fail
        Dim i_Index As Integer
        Dim s_Index As String
        Dim s_Message As String
        Dim i_Return As Integer = 0
        If Not s_Line Is Nothing AndAlso s_Line.Length > 0 Then
            ' TrimStart with no argument strips leading white space only. The text after "="
            ' keeps its own spacing, so "12 = Hello" stores " Hello".
            s_Line = s_Line.TrimStart()
            If Not s_Line.StartsWith(";") Then
                i_Index = s_Line.IndexOf("=")
                ' A key is required before the first "=". Everything after that first "=",
                ' including any further "=" signs, is the message text.
                If i_Index > 0 Then
                    s_Index = s_Line.Substring(0, i_Index).Trim
                    s_Message = s_Line.Substring(i_Index + 1, s_Line.Length - (i_Index + 1))
                    If IsNumeric(s_Index) Then
                        'We have a message identifier
                        i_Index = CInt(s_Index)
                        ' Numbers outside 0 to I_MessageCount - 1 are dropped and not counted.
                        If i_Index >= 0 And i_Index <= I_MessageCount - 1 Then
                            'We have a reference for a (future) message
                            s_Messages(i_Index) = f_MessagePlaceholders(s_Message, True, False)
                            i_Return = 1
                        End If
                    End If
                End If
            End If
        End If
        Return i_Return
    End Function 'f_ParseMessage

    Friend Function f_GetMessage(ByVal i_Index As Integer, _
                                 Optional ByVal s_1 As String = "%1%", _
                                 Optional ByVal s_2 As String = "%2%", _
                                 Optional ByVal s_3 As String = "%3%", _
                                 Optional ByVal s_4 As String = "%4%", _
                                 Optional ByVal s_5 As String = "%5%", _
                                 Optional ByVal s_6 As String = "%6%", _
                                 Optional ByVal s_7 As String = "%7%", _
                                 Optional ByVal s_8 As String = "%8%", _
                                 Optional ByVal s_9 As String = "%9%") As String
        'Get a string at a specific index from the array
        'If the message is not defined, the string "?[Index]?" is returned
        'Note: %1% to %9% should be positioned sequentially at each unique parameter-fill
        '       in the events string. Values will be inserted in the order of the parameters.
        Dim s_Result As String = "?" & CStr(i_Index) & "?"

        If f_IsMessageDefined(i_Index) Then
            If i_Index = 0 Then
                s_Result = ""
            Else
                ' Dynamic placeholders are resolved on every call. By then %pme% needs
                ' o_Options and %mmv% needs m_MindManager to be set.
                s_Result = f_MessagePlaceholders(s_Messages(i_Index), False, True)
                ' Arguments are substituted in order from %1% to %9%, so an argument
                ' containing a later placeholder is expanded again; for example, s_1 = "%2%"
                ' ends up as s_2. Every argument must be non-Nothing because of .ToString. An
                ' argument left out defaults to its own placeholder, which then stays in the
                ' text.
                s_Result = s_Result.Replace("%1%", s_1.ToString)
                s_Result = s_Result.Replace("%2%", s_2.ToString)
                s_Result = s_Result.Replace("%3%", s_3.ToString)
                s_Result = s_Result.Replace("%4%", s_4.ToString)
                s_Result = s_Result.Replace("%5%", s_5.ToString)
                s_Result = s_Result.Replace("%6%", s_6.ToString)
                s_Result = s_Result.Replace("%7%", s_7.ToString)
                s_Result = s_Result.Replace("%8%", s_8.ToString)
                s_Result = s_Result.Replace("%9%", s_9.ToString)
            End If
        End If
        Return s_Result
    End Function 'f_GetMessage

    Friend Function f_IsMessageDefined(ByVal i_Index As Integer) As Boolean
        'Helper method to test if a MessageID is defined.
        'If this returns True, then the message ID exists.
        Dim b_Result As Boolean = False
        If i_Index = 0 Then
            b_Result = True 'Null is always defined as an empty string
        ElseIf i_Index > 0 And i_Index <= UBound(s_Messages) Then
            b_Result = Not s_Messages(i_Index) Is Nothing
        End If
        Return b_Result
    End Function 'f_IsMessageDefined

    Friend Function f_MessagePlaceholders(ByVal s_Msg As String, _
                                          ByVal b_Static As Boolean, ByVal b_Dynamic As Boolean) As String
        'Replace given placeholder strings in each message if they are defined in the string
        If b_Static Then
            'Only replace built-in string substitutions once
            If s_Msg.Contains(T_REG) Then s_Msg = s_Msg.Replace(T_REG, CStr(Chr(174)))
            If s_Msg.Contains(T_TM) Then s_Msg = s_Msg.Replace(T_TM, CStr(Chr(153)))
            If s_Msg.Contains(T_CPR) Then s_Msg = s_Msg.Replace(T_CPR, CStr(Chr(169)))
            If s_Msg.Contains(T_CR) Then s_Msg = s_Msg.Replace(T_CR, vbCr)
            If s_Msg.Contains(T_LF) Then s_Msg = s_Msg.Replace(T_LF, vbLf)
            If s_Msg.Contains(T_CRLF) Then s_Msg = s_Msg.Replace(T_CRLF, vbCrLf)
            If s_Msg.Contains("%pma%") Then s_Msg = s_Msg.Replace("%pma%", T_AddInDisplayName)
            If s_Msg.Contains("%mmt%") Then s_Msg = s_Msg.Replace("%mmt%", f_GetMMTargetVersion)
            If s_Msg.Contains("%winl%") Then s_Msg = s_Msg.Replace("%winl%", f_GetWindowsLanguageName)
            ' This runs after the static placeholders above are expanded, so the values they
            ' insert are scanned as well. Text added by the dynamic pass or by f_GetMessage
            ' arguments is never scanned.
            s_Msg = f_ProcessHighChars(s_Msg)
        End If
        If b_Dynamic Then
            If s_Msg.Contains("%mml%") Then s_Msg = s_Msg.Replace("%mml%", f_GetMMResourceLanguage)
            If s_Msg.Contains("%pmv%") Then s_Msg = s_Msg.Replace("%pmv%", f_GetPMVersion)
            If s_Msg.Contains("%pme%") Then s_Msg = s_Msg.Replace("%pme%", f_GetPMEdition)
            If s_Msg.Contains("%pms%") Then s_Msg = s_Msg.Replace("%pms%", T_StandardEdition)
            If s_Msg.Contains("%pmp%") Then s_Msg = s_Msg.Replace("%pmp%", T_ProEdition)
            If s_Msg.Contains("%pmb%") Then s_Msg = s_Msg.Replace("%pmb%", f_GetPMBuild)
            If s_Msg.Contains("%mmv%") Then s_Msg = s_Msg.Replace("%mmv%", f_GetMMVersion)
        End If
        Return s_Msg
    End Function 'f_MessagePlaceholders

    Friend Function f_ProcessHighChars(ByVal s_Msg As String) As String
        'Find any high characters in the form %nn in the string and replace them with the character
        If s_Msg.Contains("%") Then
            Dim i_Code As Integer
            Dim s_Code As String
            Dim s_First As String
            ' The For bound is evaluated once, from the length before any replacement, so the
            ' loop stops early once replacements have left no room for a percent sign and the
            ' two characters read after it.
            For i_Code = 0 To s_Msg.Length - ("%".Length + 2)
                If i_Code > s_Msg.Length - ("%".Length + 2) Then Exit For
                s_First = s_Msg.Substring(i_Code, "%".Length)
                If s_First = "%" Then
                    s_Code = s_Msg.Substring(i_Code + "%".Length, 2)
                    If f_StringIsHex(s_Code) Then
                        ' A percent sign followed by two characters that f_StringIsHex accepts
                        ' is replaced, together with them, by f_StringFromHex of those two
                        ' characters. Any other percent sign is left as it is.
                        s_Msg = s_Msg.Substring(0, i_Code) & f_StringFromHex(s_Code) & s_Msg.Substring(i_Code + "%".Length + 2)
                    End If
                End If
            Next i_Code
        End If
        Return s_Msg
    End Function 'f_ProcessHighChars

    Public Function f_DumpMessages() As String
        'Generate a hex dump for the message array
        'This dumps the actual "Raw string"
        Dim i As Integer
        Dim s_Dump As String = ("Raw messages array" & vbCrLf)
        ' Slot 0 is skipped even if the file defined it.
        For i = 1 To UBound(s_Messages)
            If Not s_Messages(i) Is Nothing Then
                s_Dump &= vbCrLf & "Msg #" & CStr(i) & vbCrLf & f_HexDump(s_Messages(i)) & vbCrLf
            End If
        Next
        Return s_Dump
    End Function
#End Region

#Region "Trace"
    Friend Function f_ExportImageToFile(ByVal o_Image As System.Drawing.Image, ByVal s_Name As String) As String
        'Save an image as a file in the users temp directory and return file name
        Dim s_File As String = ""
        Try
            s_File = f_Format("%1%PowerMarkers-Image-%2%.gif", Path.GetTempPath, s_Name)
            ' An existing file of the same name is reused rather than overwritten, so the name
            ' must change when the image does. Failure shows an error box and returns "".
            If Not File.Exists(s_File) Then
                o_Image.Save(s_File, System.Drawing.Imaging.ImageFormat.Gif)
            End If
        Catch ex As Exception
            p_HandleError("While exporting control image", s_File, ex)
            s_File = ""
        End Try
        Return s_File
    End Function 'f_ExportImageToFile

    Friend Sub p_Trace(ByVal e_TraceLevel As enumTraceLevel, ByVal s_TraceMsg As String, _
                        Optional ByVal b_SuppressRepeats As Boolean = False)
        Dim b_ToLog As Boolean = True

        'Write to the trace panel, if active
        If Not o_Trace Is Nothing Then
            b_ToLog = o_Trace.Trace(e_TraceLevel, s_TraceMsg, b_SuppressRepeats)
        End If

        'Write to the log file, if active
        If f_LogFile.Length > 0 Then
            If b_ToLog Then
                ' Without a trace pane every message is logged; with one, the pane decides
                ' through its return value. Only trl_ERROR, trl_Unknown, trl_Normal and
                ' trl_Debug reach the file, so any other level is never logged.
                Select Case e_TraceLevel
                    Case enumTraceLevel.trl_ERROR
                        p_LogFile(s_TraceMsg, , True)
                    Case enumTraceLevel.trl_Unknown, enumTraceLevel.trl_Normal, enumTraceLevel.trl_Debug
                        p_LogFile(s_TraceMsg)
                End Select
            End If
        End If

    End Sub 'p_Trace

#End Region

#Region "Exceptions"
    ''' <summary>
    ''' Every error is both traced and shown in a modal message box. s_Message must not be
    ''' Nothing.
    ''' </summary>
    Friend Sub p_HandleError(ByVal s_Context As String, ByVal s_Message As String, Optional ByRef o_Ex As Exception = Nothing)
        Dim s_Error As String = "Error: " & s_Context
        If s_Message.Length > 0 Then s_Error &= vbCrLf & s_Message
        If Not o_Ex Is Nothing Then s_Error &= vbCrLf & f_GetExceptionText(o_Ex)
        p_Trace(enumTraceLevel.trl_ERROR, s_Error)
        f_MessageBox(s_Error, MsgBoxStyle.Critical)
    End Sub

    Friend Function f_GetExceptionText(ByVal o_Ex As Exception, Optional ByVal s_Caption As String = "") As String
        Dim s_Message As String
        s_Message = f_Format("%1%%n%Message: %2%%n%Source: %3%%n%Stack: %4%", s_Caption, _
                             o_Ex.Message, _
                             o_Ex.Source, _
                             o_Ex.StackTrace)
        ' Inner exceptions are appended recursively, stopping at the first one with an empty
        ' message.
        If Not o_Ex.InnerException Is Nothing AndAlso o_Ex.InnerException.Message.Length > 0 Then
            s_Message &= vbCrLf & f_GetExceptionText(o_Ex.InnerException)
        End If
        Return s_Message
    End Function 'f_GetExceptionText
#End Region

#Region "UI"
    Friend Function f_MessageBox(ByVal s_Message As String, Optional ByVal i_Style As MsgBoxStyle = MsgBoxStyle.Information) As MsgBoxResult
        'Define a styled Mindjet MessageBox with given message
        Dim i_Return As MsgBoxResult
        ' The message is wrapped at 70 characters, and the call blocks until the box is
        ' dismissed.
        i_Return = MsgBox(f_Wrap(s_Message, 70), i_Style, T_AddInDisplayName)
        Return i_Return
    End Function 'f_MessageBox

    Friend Function f_InputBox(ByVal s_Prompt As String, ByRef s_Input As String) As Boolean
        'Display an input Box
        Dim s_Result As String
        Dim b_Return As Boolean = False
        s_Result = InputBox(s_Prompt, T_AddInDisplayName, s_Input)
        ' InputBox returns "" both on Cancel and on an empty entry. Both give False and leave
        ' s_Input unchanged.
        If s_Result.Length > 0 Then
            b_Return = True
            s_Input = s_Result
        End If
        Return b_Return
    End Function 'f_InputBox

#End Region

#Region "Data Access"
    '-------------------------------------------------------------------------
    Friend Function f_GetPrimarySelection(ByRef m_Topic As Mindjet.MindManager.Interop.Topic, _
                                          Optional ByVal m_Document As Mindjet.MindManager.Interop.Document = Nothing) _
                                           As Boolean
        'Get the main (primary) selection.
        'Params:   m_Topic = The return reference for the primary topic, null on error
        '          m_Document = (Optional) the document you want the selection from. It will be
        '           the active document if omitted
        'Return:  True for success, false if failed.
        'NOTE: Sometimes we should use the "Primary selection" and
        ' some other times use the "Active topic"

        Dim b_Return As Boolean = False
        ' With a document open but no primary selection, m_Topic still returns the central
        ' topic while the result is False. m_Topic is Nothing only when no document is open.
        m_Topic = Nothing
        If m_MindManager.Documents.Count > 0 Then
            If m_Document Is Nothing Then m_Document = m_MindManager.ActiveDocument
            m_Topic = m_Document.CentralTopic
            If Not m_Document.Selection.PrimaryTopic Is Nothing Then
                m_Topic = m_Document.Selection.PrimaryTopic
                b_Return = True
            End If
        End If
        Return b_Return
    End Function 'f_GetPrimarySelection

    '-------------------------------------------------------------------------
    Friend Function f_LogDir() As String
        'Get the users personal directory
        '\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders
        'Key is "Personal".
        'Result is a string name of an existing directory ending with "\", or ""
        If s_LogDir.Length = 0 Then
            Try
                Dim o_RegKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False)
                If Not o_RegKey Is Nothing Then
                    s_LogDir = o_RegKey.GetValue("Personal", 0).ToString
                    o_RegKey.Close()
                End If
            Catch ex As Exception
                'Can't read My Docs path
            End Try
            ' Only a success is cached. While s_LogDir is empty, the registry is read again on
            ' every call. A non-empty result always ends with "\".
            If s_LogDir.Length > 0 AndAlso Not Directory.Exists(s_LogDir) Then s_LogDir = ""
            If s_LogDir.Length > 0 AndAlso Not s_LogDir.EndsWith("\") Then s_LogDir &= "\"
        End If
        Return s_LogDir
    End Function 'f_LogDir

    '-------------------------------------------------------------------------
    Public Function f_LogFile() As String
        'Return the directory wih log file name appended if log file active, else an empty string
        Dim s_Result As String = ""
        If s_LogFile.Length > 0 Then
            If f_LogDir.Length > 0 Then s_Result = f_LogDir() & s_LogFile
        End If
        Return s_Result
    End Function 'f_LogFile

    '-------------------------------------------------------------------------
    Friend Sub p_LogFile(ByVal s_Prefix As String, _
                       Optional ByVal s_Value As String = "", _
                       Optional ByVal b_IsError As Boolean = False)
        'log an event to the Personal-Local-PowerMarkers.log file
        '(Log file directory may vary by platform)
        'Set  s_Prefix to "" to do the housekeeping on open/close
        Dim s_Line As String = Now.ToString & " "
        ' f_LogFile is empty unless both s_LogFile and the documents directory are set, and an
        ' empty value switches logging off.
        With Utilities.f_LogFile
            If .Length > 0 Then
                Try
                    ' An empty prefix writes a session header with the build and edition, so
                    ' o_Options must already exist. If it does not, the error is swallowed and
                    ' nothing is written.
                    If s_Prefix.Length = 0 Then
                        s_Line = vbCrLf & "*** NEW SESSION *** " & vbCrLf & s_Line & T_AddInDisplayName
                        s_Value = f_GetPMBuild() & " " & f_GetPMEdition()
                    Else
                        If b_IsError Then s_Line &= "*** ERROR *** "
                        ' Only CRLF pairs are flattened. An entry stays on one line unless it
                        ' holds a bare CR or LF.
                        s_Line &= s_Prefix.Replace(vbCrLf, " ")
                    End If
                    If s_Value.Length > 0 Then
                        s_Line &= " = " & s_Value.Replace(vbCrLf, " ")
                    End If
                    s_Line &= vbCrLf
                    File.AppendAllText(f_LogFile, s_Line)
                Catch ex As Exception
                    'Don't sweat errors here: wait until this function is called again
                End Try
            End If
        End With
    End Sub 'p_LogFile
#End Region

#Region "Topic Selection"
    Friend Function f_ScrollToTopic(ByVal m_Topic As Mindjet.MindManager.Interop.Topic, _
                                    ByVal b_Select As Boolean) As Boolean
        'Bring a given topic into view
        '(Called by hot-list and hot-legend pane events)
        'Params:  m_Topic = The topic to synchronise on
        '         b_Select = Select only the topic found, else, just bring into view and make no selection
        'Return:  True for success, False for fail
        Dim b_Return As Boolean = False

        'This code would be activated by single-click
        'If You wish to select-only, select-only will always snap-into-view
        Select Case m_Topic.Document.ActiveViewMode
            ' Other view modes do nothing and return False. m_Topic must not be Nothing.
            Case Mindjet.MindManager.Interop.MmViewMode.mmViewMode2DMap
                If Utilities.f_SnapTopicIntoView(m_Topic) Then
                    ' Centring and selecting run only when b_Select is set, and only after the
                    ' topic was unfiltered and snapped.
                    If b_Select Then m_Topic.CenterInView()
                    If b_Select Then m_Topic.SelectOnly()
                    b_Return = True
                End If
            Case Mindjet.MindManager.Interop.MmViewMode.mmViewModeOutliner
                If Utilities.f_SnapTopicIntoView(m_Topic) Then
                    If b_Select Then m_Topic.SelectOnly()
                    b_Return = True
                End If
        End Select
        Return b_Return

    End Function 'f_ScrollToTopic

    Friend Function f_FocusOnTopic(ByVal m_Topic As Mindjet.MindManager.Interop.Topic) As Boolean
        'Bring a given topic into view and focus on it
        '(Called by hot-list and hot-legend pane events)
        'Select only will snap into view
        'As will (2D Map mode only) centre in view
        Dim b_Return As Boolean = False
        Try
            'This code would be activated by single-click
            Select Case m_Topic.Document.ActiveViewMode
                Case Mindjet.MindManager.Interop.MmViewMode.mmViewMode2DMap
                    ' In the map view Focus is used instead of SnapIntoView. Any error in
                    ' either view returns False.
                    p_UnFilterTopic(m_Topic) 'Let focus remove a topic filter here
                    m_Topic.Focus()
                    m_Topic.SelectOnly()
                    b_Return = True
                Case Mindjet.MindManager.Interop.MmViewMode.mmViewModeOutliner
                    If f_SnapTopicIntoView(m_Topic) Then
                        m_Topic.SelectOnly()
                        b_Return = True
                    End If
            End Select
        Catch ex As Exception
            b_Return = False 'Failsafe 1502
        End Try
        Return b_Return
    End Function 'f_FocusOnTopic

    Friend Function f_SnapTopicIntoView(ByVal m_Topic As Mindjet.MindManager.Interop.Topic) As Boolean
        'Bring the given topic into view, removing any filter on it first
        'Params:  m_Topic = The topic to show.
        'Return:  TRUE if successful, else FALSE on failure (Failsafe 1502)
        Dim b_Return As Boolean = False
        Select Case m_Topic.Document.ActiveViewMode
            Case Mindjet.MindManager.Interop.MmViewMode.mmViewMode2DMap
                ' In both views the filter is removed before the view is moved.
                p_UnFilterTopic(m_Topic) 'Let focus remove a topic filter here
                Try
                    m_Topic.SnapIntoView()
                    b_Return = True
                Catch ex As Exception
                    b_Return = False 'Failsafe 1502
                End Try
            Case Mindjet.MindManager.Interop.MmViewMode.mmViewModeOutliner
                p_UnFilterTopic(m_Topic) 'Let focus remove a topic filter here
                ' In the outliner, showing the topic means expanding its collapsed ancestors.
                b_Return = f_SnapIntoView(m_Topic)
        End Select
        Return b_Return
    End Function 'f_SnapTopicIntoView

    Friend Function f_SnapIntoView(ByVal m_Topic As Mindjet.MindManager.Interop.Topic) As Boolean
        'Make sure that the topic is in view
        'Params:  m_Topic = The new selection item.
        'Return:  TRUE if the add was successful, else FALSE on failure (Failsafe 1502)
        Dim m_Topics(-1) As Mindjet.MindManager.Interop.Topic
        Dim i_Index As Integer
        Dim i_CheckPoint As Integer = 0
        Dim b_Return As Boolean = True
        ' The climb stops at a main topic, or at the central topic, which has no parent.
        Do While Not m_Topic.IsMainTopic
            If Not f_HasParentTopic(m_Topic) Then
                Exit Do
            End If
            m_Topic = f_GetParentTopic(m_Topic)
            ReDim Preserve m_Topics(i_CheckPoint)
            m_Topics(i_CheckPoint) = m_Topic
            i_CheckPoint += 1
        Loop
        ' Ancestors were collected from the nearest one upward, so this loop expands them from
        ' the top down. Collection stops at a main topic, which is included. The central topic
        ' and the starting topic are never expanded. A failure sets False, but the remaining
        ' ancestors are still expanded.
        For i_Index = i_CheckPoint - 1 To 0 Step -1
            Try
                If m_Topics(i_Index).Collapsed Then m_Topics(i_Index).SetLevelOfDetail(1)
            Catch ex As Exception
                b_Return = False 'Failsafe 1502
            End Try
            m_Topics(i_Index) = Nothing
        Next
        m_Topics = Nothing
        Return b_Return
    End Function 'f_SnapIntoView

    Friend Sub p_UnFilterTopic(ByVal m_Topic As Mindjet.MindManager.Interop.Topic)
        'Remove the filter from a topic and each of its parents up the hierarchy
        If m_Topic.Filtered Then
            ' This runs only when the topic itself is filtered. The topic and every ancestor
            ' below the central topic are then unfiltered, whether or not each one was
            ' filtered. The central topic is never changed.
            Do While f_HasParentTopic(m_Topic)
                m_Topic.Filtered = False
                m_Topic = f_GetParentTopic(m_Topic)
            Loop
        End If
    End Sub 'p_UnFilterTopic
#End Region

#Region "Read/write properties (handle ReadOnly conditions)"
#Region "Task Complete"

    Friend Function f_TaskCompleteIsRW(ByVal m_Task As Mindjet.MindManager.Interop.Task) As Boolean
        'Return the read-write status of the task completion property of this task (TRUE if we can write)
        'This varies depending on if a Sig-List is present
        Dim b_Return As Boolean = Not m_Task.CompleteReadOnly
        Return b_Return
    End Function

    ''' <summary>
    ''' Returns False and writes nothing when the field is read-only. i_Percent is written
    ''' without a range check.
    ''' </summary>
    Friend Function f_WriteTaskComplete(ByVal m_Task As Mindjet.MindManager.Interop.Task, ByVal i_Percent As Integer) As Boolean
        'Write to the percent complete property of a task
        '(If Sig Lists are active, this may be read-only and we can't change the setting!)
        Dim b_Return As Boolean
        If f_TaskCompleteIsRW(m_Task) Then
            m_Task.Complete = i_Percent
            b_Return = True
        Else
            b_Return = False
        End If
        Return b_Return
    End Function

#End Region 'Task complete

#Region "Task Priority"

    Friend Function f_TaskPriorityIsRW(ByVal m_Task As Mindjet.MindManager.Interop.Task) As Boolean
        'Return the read-write status of the task priority property of this task (TRUE if we can write)
        'This varies depending on if a Sig-List is present
        Dim b_Return As Boolean = Not m_Task.PriorityReadOnly
        Return b_Return
    End Function

    ''' <summary>
    ''' Returns False and writes nothing when the priority is read-only.
    ''' </summary>
    Friend Function f_WriteTaskPriority(ByVal m_Task As Mindjet.MindManager.Interop.Task, ByVal e_Priority As Mindjet.MindManager.Interop.MmTaskPriority) As Boolean
        'Write to the priority property of a task
        '(If Sig Lists are active, this may be read-only and we can't change the setting!)
        Dim b_Return As Boolean
        If f_TaskPriorityIsRW(m_Task) Then
            m_Task.Priority = e_Priority
            b_Return = True
        Else
            b_Return = False
        End If
        Return b_Return
    End Function

#End Region 'Task Priority

#Region "Start Date"

    Friend Function f_TaskStartDateIsRW(ByVal m_Task As Mindjet.MindManager.Interop.Task) As Boolean
        'Return the read-write status of the start date property of this task (TRUE if we can write)
        'This varies depending on if a Sig-List is present
        Dim b_Return As Boolean = Not m_Task.StartDateReadOnly
        Return b_Return
    End Function

    ''' <summary>
    ''' Returns False and writes nothing when the start date is read-only.
    ''' </summary>
    Friend Function f_WriteTaskStartDate(ByVal m_Task As Mindjet.MindManager.Interop.Task, ByVal d_StartDate As Date) As Boolean
        'Write to the start date property of a task
        '(If Sig Lists are active, this may be read-only and we can't change the setting!)
        Dim b_Return As Boolean
        If f_TaskStartDateIsRW(m_Task) Then
            m_Task.StartDate = d_StartDate
            b_Return = True
        Else
            b_Return = False
        End If
        Return b_Return
    End Function

#End Region 'Start date

#Region "Duration"

    Friend Function f_TaskDurationIsRW(ByVal m_Task As Mindjet.MindManager.Interop.Task) As Boolean
        'Return the read-write status of the duration property of this task (TRUE if we can write)
        'This varies depending on if a Sig-List is present
        Dim b_Return As Boolean = Not m_Task.DurationReadOnly
        Return b_Return
    End Function

    ''' <summary>
    ''' Returns False and writes nothing when the duration is read-only. The value is in whole
    ''' hours.
    ''' </summary>
    Friend Function f_WriteTaskDurationInHours(ByVal m_Task As Mindjet.MindManager.Interop.Task, ByVal i_DurationInHours As Integer) As Boolean
        'Write to the duration property of a task
        '(If Sig Lists are active, this may be read-only and we can't change the setting!)
        Dim b_Return As Boolean
        If f_TaskDurationIsRW(m_Task) Then
            m_Task.DurationInHours = i_DurationInHours
            b_Return = True
        Else
            b_Return = False
        End If
        Return b_Return
    End Function

#End Region 'Duration

#Region "Due Date"

    Friend Function f_TaskDueDateIsRW(ByVal m_Task As Mindjet.MindManager.Interop.Task) As Boolean
        'Return the read-write status of the due date property of this task (TRUE if we can write)
        'This varies depending on if a Sig-List is present
        Dim b_Return As Boolean = Not m_Task.DueDateReadOnly
        Return b_Return
    End Function

    ''' <summary>
    ''' Returns False and writes nothing when the due date is read-only.
    ''' </summary>
    Friend Function f_WriteTaskDueDate(ByVal m_Task As Mindjet.MindManager.Interop.Task, ByVal d_DueDate As Date) As Boolean
        'Write to the due date property of a task
        '(If Sig Lists are active, this may be read-only and we can't change the setting!)
        Dim b_Return As Boolean
        If f_TaskDueDateIsRW(m_Task) Then
            m_Task.DueDate = d_DueDate
            b_Return = True
        Else
            b_Return = False
        End If
        Return b_Return
    End Function

#End Region 'duedate

#Region "Resources"

    Friend Function f_TaskResourcesIsRW(ByVal m_Task As Mindjet.MindManager.Interop.Task) As Boolean
        'Return the read-write status of the resources property of this task (TRUE if we can write)
        'This varies depending on if a Sig-List is present
        Dim b_Return As Boolean = Not m_Task.ResourcesReadOnly
        Return b_Return
    End Function

    ''' <summary>
    ''' Returns False and writes nothing when the resources are read-only. The string is written
    ''' as passed, without f_ResourceClean.
    ''' </summary>
    Friend Function f_WriteTaskResources(ByVal m_Task As Mindjet.MindManager.Interop.Task, ByVal s_Resources As String) As Boolean
        'Write to the resources property of a task
        '(If Sig Lists are active, this may be read-only and we can't change the setting!)
        Dim b_Return As Boolean
        If f_TaskResourcesIsRW(m_Task) Then
            m_Task.Resources = s_Resources
            b_Return = True
        Else
            b_Return = False
        End If
        Return b_Return
    End Function

#End Region 'Resources
#End Region

#Region "Objects to topics"
    Public Function f_GetCentralTopic(ByVal m_Doc As Mindjet.MindManager.Interop.Document) _
    As Mindjet.MindManager.Interop.Topic
        'Get the Central topic, unless it is filtered out - (See bug #1740)
        'In that case get the first topic found in the range (if there are any)
        Dim m_Topic As Mindjet.MindManager.Interop.Topic
        Dim m_Search As Mindjet.MindManager.Interop.Topic
        m_Topic = m_Doc.CentralTopic
        ' When the central topic is hidden, the search starts from item 1 of the all-topics
        ' range and climbs while the parent is not filtered. The result is the topic just
        ' below the nearest filtered ancestor, or the central topic if no ancestor is
        ' filtered. An empty range returns the hidden central topic.
        If Not m_Doc.CentralTopic.IsVisible Then
            If m_Doc.Range(Mindjet.MindManager.Interop.MmRange.mmRangeAllTopics).Count > 0 Then
                'Take item [1] of the range and walk up to the highest unfiltered topic.
                'It seems that the OM just marks the Central Topic InVisible but does not actually filter it
                m_Topic = CType(m_Doc.Range(Mindjet.MindManager.Interop.MmRange.mmRangeAllTopics)(1), Mindjet.MindManager.Interop.Topic)
                Do While f_HasParentTopic(m_Topic)
                    m_Search = f_GetParentTopic(m_Topic)
                    If m_Search.Filtered Then
                        'We found the highest visible topic
                        Exit Do
                    Else
                        'Look again
                        m_Topic = m_Search
                    End If
                Loop
            End If
        End If
        Return m_Topic
    End Function

    Friend Function f_HasParentTopic(ByVal m_Topic As Mindjet.MindManager.Interop.Topic) As Boolean
        'Does this topic have a parent?
        Dim b_Return As Boolean
        ' Only the central topic has no parent; floating topics report one.
        b_Return = Not m_Topic.IsCentralTopic
        Return b_Return
    End Function

    Friend Function f_GetParentTopic(ByVal m_Topic As Mindjet.MindManager.Interop.Topic) As Mindjet.MindManager.Interop.Topic
        'Function to retrieve the appropriate parent topic under all circumstances
        '(On error returns "nothing")
        Dim m_Parent As Mindjet.MindManager.Interop.Topic = Nothing
        Try
            If f_HasParentTopic(m_Topic) Then
                ' Floating topics and callouts on relationships report the central topic as
                ' their parent. Summary topics report the topic that owns their boundary.
                If m_Topic.IsFloatingTopic Then
                    m_Parent = m_Topic.Document.CentralTopic
                ElseIf m_Topic.IsSummaryTopic Then
                    m_Parent = m_Topic.ParentBoundary.Topic
                ElseIf m_Topic.IsCalloutTopic Then
                    'Check if this is a callout on a relationship
                    If Not m_Topic.ParentRelationship Is Nothing Then
                        m_Parent = m_Topic.Document.CentralTopic
                    Else
                        m_Parent = m_Topic.ParentTopic
                    End If
                Else
                    m_Parent = m_Topic.ParentTopic
                End If
            End If
        Catch ex As Exception
            'Note: This would return Nothing on error anyway
            '(Note 1840)
            m_Parent = Nothing
        End Try
        Return m_Parent
    End Function 'f_GetParentTopic

    Friend Function f_GetUnfilteredParentTopic(ByVal m_Topic As Mindjet.MindManager.Interop.Topic) As Mindjet.MindManager.Interop.Topic
        'Returns the nearest unfiltered parent topic. Returns Nothing if no such parent topic could be found
        Dim m_Parent As Mindjet.MindManager.Interop.Topic = Nothing
        Try
            ' The starting topic itself is not tested. A central topic, or a chain with no
            ' unfiltered ancestor, returns Nothing.
            Do While f_HasParentTopic(m_Topic)
                m_Topic = f_GetParentTopic(m_Topic)
                If Not m_Topic.Filtered Then
                    m_Parent = m_Topic
                    Exit Do
                End If
            Loop
        Catch ex As Exception
            'Note: This would return Nothing on error anyway
            '(Note 1840)
            m_Parent = Nothing
        End Try
        Return m_Parent
    End Function 'f_GetUnfilteredParentTopic

    Friend Function f_IsTopicInScope(ByVal m_Topic As Mindjet.MindManager.Interop.Topic) As Boolean
        'Handy function to see if an object is still valid
        Dim b_Return As Boolean = False
        If Not m_Topic Is Nothing Then
            Try
                b_Return = m_Topic.IsValid
            Catch ex As Exception
                'If we raise an error reading the IsValid property, then the object
                'is out of scope
                b_Return = False
            End Try
        End If
        Return b_Return
    End Function 'f_IsTopicInScope

#End Region

#Region "Resource Strings"
    ''' <summary>
    ''' Semicolons become commas first. The loop repeats until a pass changes nothing. Each pass
    ''' drops spaces next to a comma and one leading and one trailing comma. Example: "Bob ;
    ''' Ann," becomes "Bob,Ann". Empty entries such as the one in "Bob,,Ann" are kept, and
    ''' spaces not touching a comma stay.
    ''' </summary>
    Friend Function f_ResourceClean(ByVal s_Resource As String) As String
        'Remove spaces around separators and leading or trailing separators
        Dim s_NewText As String

        s_Resource = s_Resource.Replace(T_ResourceSep2, T_ResourceSep1)

        Do
            s_NewText = s_Resource
            s_Resource = s_Resource.Replace(T_ResourceSep1 & " ", T_ResourceSep1)
            s_Resource = s_Resource.Replace(" " & T_ResourceSep1, T_ResourceSep1)
            If s_Resource.StartsWith(T_ResourceSep1) Then
                s_Resource = s_Resource.Substring(T_ResourceSep1.Length)
            End If
            If s_Resource.EndsWith(T_ResourceSep1) Then
                s_Resource = s_Resource.Substring(0, s_Resource.Length - T_ResourceSep1.Length)
            End If
            If s_Resource = s_NewText Then Exit Do
        Loop

        Return s_Resource

    End Function 'f_ResourceClean

    Friend Function f_ResourceContains(ByVal s_Resource As String, ByVal s_Field As String) As Boolean
        'Cleans and searches a Resource String for a resource
        Dim b_Return As Boolean = False
        s_Field = s_Field.Trim.ToUpper
        ' An empty or blank field is never reported as contained.
        If s_Field.Length > 0 Then
            s_Resource = f_ResourceClean(s_Resource).ToUpper
            If s_Resource.Length > 0 Then
                ' Wrapping both strings in commas makes the match whole-entry: ",ANN,BOB,"
                ' contains ",BOB," but not ",BO,". The comparison ignores case through
                ' ToUpper.
                s_Resource = T_ResourceSep1 & s_Resource & T_ResourceSep1
                s_Field = T_ResourceSep1 & s_Field & T_ResourceSep1
                b_Return = s_Resource.Contains(s_Field)
            End If
        End If
        Return b_Return
    End Function 'f_ResourceContains

    Friend Function f_ResourceAdd(ByVal s_Resource As String, ByVal s_Field As String) As String
        'Adds a resource to the resource string if it is not already present
        If Not f_ResourceContains(s_Resource, s_Field) Then
            s_Resource = f_ResourceClean(s_Resource)
            If s_Resource.Length > 0 Then s_Resource &= T_ResourceSep1
            s_Resource &= s_Field
        End If
        Return s_Resource
    End Function 'f_ResourceAdd

    Friend Function f_ResourceRemove(ByVal s_Resource As String, ByVal s_Field As String) As String
        'Removes a resource from the list by recreating the list in a new string without it
        s_Resource = f_ResourceClean(s_Resource)
        s_Field = T_ResourceSep1 & s_Field & T_ResourceSep1
        ' This uses the case-sensitive VB Replace, unlike f_ResourceContains, so "bob" does
        ' not remove "Bob". Example: "Ann, Bob;Cy" minus "Bob" gives "Ann,Cy".
        s_Resource = f_ResourceClean(Replace(T_ResourceSep1 & s_Resource & T_ResourceSep1, s_Field, T_ResourceSep1))
        Return s_Resource
    End Function 'f_ResourceRemove

    Friend Function f_ResourceReformat(ByVal s_Resource As String) As String
        'Clean the resource list and put a space after each separator
        s_Resource = f_ResourceClean(s_Resource)
        ' Example: "Ann;Bob" gives "Ann, Bob".
        s_Resource = s_Resource.Replace(T_ResourceSep1, T_ResourceSep1 & " ")
        Return s_Resource
    End Function 'f_ResourceReformat
#End Region

#Region "Active Documents"
    Public Declare Function SetFocus Lib "user32" (ByVal hwnd As IntPtr) As IntPtr 'Bring main window into focus
    Friend Sub p_ReselectActiveDocument() 'Bring the active document screen to the top
        ' Does nothing when no document is open.
        If f_IsDocumentActive() Then SetFocus(New IntPtr(m_MindManager.ActiveDocument.Window.hWnd))
    End Sub 'p_ReselectActiveDocument
    Friend Function f_IsDocumentActive() As Boolean 'Is there an active open doc?
        Dim b_Return As Boolean
        b_Return = Not f_GetActiveDocument() Is Nothing
        Return b_Return
    End Function 'f_IsDocumentActive
    Friend Function f_GetActiveDocument() As Mindjet.MindManager.Interop.Document 'Get the active doc (Nothing if none)
        Dim m_Doc As Mindjet.MindManager.Interop.Document = Nothing
        ' ActiveDocument is read only when at least one document is open.
        If m_MindManager.Documents.Count > 0 Then
            m_Doc = m_MindManager.ActiveDocument()
        End If
        Return m_Doc
    End Function 'f_GetActiveDocument
#End Region

#Region "Application and Document Events"
    '..Added this as another way to ensure that we have a valid Topic (Bug #1700)
    Friend Function f_ObjectToTopic(ByVal o_Object As Object) As Mindjet.MindManager.Interop.Topic
        'Return a Topic from an application event argument
        'This is because if a topic is no longer valid, simply converting it
        'will raise an unhandled error. (Bug #1244)
        'We just fall out of the function at the earliest sign of a problem,
        'which prevents the system failing when you delete a local map.
        Dim m_Topic As Mindjet.MindManager.Interop.Topic = Nothing
        If Not o_Object Is Nothing Then
            Try
                ' Casting a topic that is no longer valid throws, and the result becomes
                ' Nothing.
                m_Topic = CType(o_Object, Mindjet.MindManager.Interop.Topic)
            Catch ex As Exception
                m_Topic = Nothing
            End Try
        End If
        Return m_Topic
    End Function

#End Region

#Region "Document and Doc object Telemetry"
    Friend Function f_ObjectToDocumentObject(ByVal o_Object As System.Object) As Mindjet.MindManager.Interop.DocumentObject
        'Returns a document object. Failsafe
        Dim m_Return As Mindjet.MindManager.Interop.DocumentObject
        Try
            ' A failed cast returns Nothing instead of throwing.
            m_Return = CType(o_Object, Mindjet.MindManager.Interop.DocumentObject)
        Catch ex As Exception
            m_Return = Nothing
        End Try
        Return m_Return
    End Function

    Friend Function f_ObjectToDocument(ByRef o_Object As System.Object) As Mindjet.MindManager.Interop.Document
        'Try to convert and pass back a document object from the application object in a doc-changed event
        'This sometimes fails on save-as, open and select
        Dim m_Document As Mindjet.MindManager.Interop.Document = Nothing
        If Not o_Object Is Nothing Then
            Try
                ' Failures are traced as errors and return Nothing. o_Object is ByRef but is
                ' never changed.
                m_Document = CType(o_Object, Mindjet.MindManager.Interop.Document)
            Catch ex As Exception
                p_Trace(enumTraceLevel.trl_ERROR, f_GetExceptionText(ex, "f_ObjectToDocument(Catch) = "))
                m_Document = Nothing 'We have a dead document object
            End Try
        End If
        Return m_Document
    End Function 'f_ObjectToDocument

    Friend Function f_IsDocumentValid(ByVal m_Document As Mindjet.MindManager.Interop.Document) As Boolean
        'Return true if the document is a 'good' native Doc, else fail
        Dim b_Return As Boolean = False
        ' Only native maps and templates qualify, and m_Document must not be Nothing.
        If m_Document.Type = Mindjet.MindManager.Interop.MmDocumentType.mmDocTypeMap Or m_Document.Type = Mindjet.MindManager.Interop.MmDocumentType.mmDocTypeTemplate Then
            If m_Document.IsValid Then b_Return = True
        End If
        Return b_Return
    End Function 'f_IsDocumentValid
#End Region

#Region "Flag A utilities"
#Region "Watch flags"
    'Are watch flags active?
    Friend Function f_WatchFlag(ByVal e_Flag As enumWatchFlags) As Boolean
        Dim b_Return As Boolean = False
        ' Always False while there is no trace pane.
        If Not o_Trace Is Nothing Then b_Return = o_Trace.WatchFlag(e_Flag)
        Return b_Return
    End Function 'f_WatchFlag
#End Region

#Region "Patch flags"
    'Are patch flags active?
    Friend Function f_PatchFlag(ByVal i_Index As Integer) As Boolean
        Dim b_Return As Boolean = False
        Dim i_FlagVal As Integer
        If i_Index > 0 And i_Index < 16 Then
            'Create a power of two flag value for the index and test it against the active patch flags
            i_FlagVal = CInt(Pow(2, i_Index - 1))
            ' The mask is the constant 6, so of the accepted indexes 1 to 15 only 2 and 3
            ' return True. Index 1 gives flag value 1, which 6 does not contain.
            b_Return = (6L And i_FlagVal) = i_FlagVal
        End If
        Return b_Return
    End Function 'f_PatchFlag
#End Region

#End Region

#Region "Random generator"

    Friend Function f_Random() As String
        'Return a random number as a hex string
        'from a System.Random object held in a private member
        If o_Random Is Nothing Then o_Random = New Random()
        Dim s_Return As String
        ' Random.Next is never negative, so Hex gives one to eight digits without leading
        ' zeros; 255 becomes "FF".
        s_Return = Hex(o_Random.Next)
        Return s_Return
    End Function 'f_Random

#End Region

#Region "Clean Topic Text"
    Friend Function f_CleanTopicText(ByVal s_Text As String) As String
        'Convert any CRLFs or LFs to single Spaces
        'Used for smart labels, resource displays etc
        s_Text = s_Text.Replace(" " & vbCrLf, vbLf) '(sic) remove leading space first
        s_Text = s_Text.Replace(vbCrLf, vbLf)
        s_Text = s_Text.Replace(vbLf, " ")
        ' This is a single Replace pass, so a run of three or four spaces still leaves two.
        Return s_Text.Trim.Replace("  ", " ")
    End Function 'f_CleanTopicText
#End Region

#Region "Tooltips"
    Friend Sub p_SetToolTip(ByVal o_Tip As ToolTip, ByVal o_Control As Control, ByVal s_Text As String)
        'Name a tooltip from a control
        'Returns: nothing, could set a tooltip
        If o_Options.ShowToolTips Then
            With o_Tip
                .SetToolTip(o_Control, f_ToolTipText(s_Text))
                .ToolTipTitle = f_ToolTipText(s_Text, True)
                ' 20000 ms keeps the tip up for 20 seconds.
                .AutoPopDelay = 20000
                .ToolTipIcon = ToolTipIcon.Info
            End With
        End If
    End Sub 'p_SetToolTip

    Friend Function f_ToolTipText(ByVal s_Tip As String, Optional ByVal b_GetTitle As Boolean = False) As String
        'Get the text or title of a tooltip as defined in Messages.ini
        'The text is before the first line feed, the title after it
        'If b_GetTitle = True, just get title. If False, just get tip
        'Returns: Tooltip units as determined by flag
        Dim i_Index As Integer
        ' Text before the first LF is the tip and text after it is the title. Without an LF
        ' the title is empty and the whole string is the tip. Example: "Save" & vbLf & "File"
        ' gives the tip "Save" and the title "File".
        i_Index = s_Tip.IndexOf(vbLf)
        If b_GetTitle Then
            If i_Index >= 0 Then
                s_Tip = s_Tip.Substring(i_Index + vbLf.Length)
            Else
                s_Tip = ""
            End If
        Else
            If i_Index >= 0 Then
                s_Tip = s_Tip.Substring(0, i_Index)
            End If
        End If
        Return f_Wrap(f_Format(s_Tip), 60) 'Use the word-wrap function to give the tooltip regular margins
    End Function 'f_TooltipText

#End Region

#Region "Group behaviours"
    'Allows us to find and change behaviours without referring back to the maps object

    Friend Function f_GroupBehaviourFromGroup(ByVal m_Group As Mindjet.MindManager.Interop.MapMarkerGroup, _
                                    ByVal b_ReadCustomConfig As Boolean) As enumManagedBehaviour
        'Given a map marker group, return a managed behaviour
        Dim e_Behaviour As enumManagedBehaviour
        ' With a custom config the suffix on the group name decides, with unmanaged as the
        ' fallback. Otherwise the options table is looked up by group type and by the name
        ' without its suffix.
        If b_ReadCustomConfig Then
            e_Behaviour = f_GroupBehaviourFromName(m_Group.Name.Trim, _
                                                   enumManagedBehaviour.mgb_Unmanaged)
        Else
            e_Behaviour = o_Options.DefconBehaviours.Behaviour(m_Group.Type, _
                                                               f_CleanGroupName(m_Group.Name.Trim))
        End If
        Return e_Behaviour
    End Function 'f_GroupBehaviourFromGroup

    Friend Function f_GroupBehaviourFromName(ByVal s_GroupName As String, _
                              ByVal e_DefaultBehaviour As enumManagedBehaviour) As enumManagedBehaviour

        'Checks the group name suffix for a behaviour
        'Calling parameters: s_GroupName         the group name
        '                    e_DefaultBehaviour  the behaviour if no suffix matches
        'Returned value:      behaviour      enumerated managedBehaviour object
        Dim e_Behaviour As enumManagedBehaviour = e_DefaultBehaviour

        ' Only the end of the name is tested, and "=" always yields combining. Averaging has
        ' no suffix of its own, so passing averaging through f_BehaviourToSuffix and back
        ' through here gives combining.
        If f_TestGroupSuffix(s_GroupName, T_SuffixHotListOnly) Then
            e_Behaviour = enumManagedBehaviour.mgb_HotListOnly
        ElseIf f_TestGroupSuffix(s_GroupName, T_SuffixOrderForwards) Then
            e_Behaviour = enumManagedBehaviour.mgb_OrderForwards
        ElseIf f_TestGroupSuffix(s_GroupName, T_SuffixOrderReverse) Then
            e_Behaviour = enumManagedBehaviour.mgb_OrderReverse
        ElseIf f_TestGroupSuffix(s_GroupName, T_SuffixCombining) Then
            e_Behaviour = enumManagedBehaviour.mgb_Combining
        End If

        Return e_Behaviour

    End Function 'f_GroupBehaviourFromName

    ''' <summary>
    ''' Rules by group type. Type 3 accepts only forward or reverse order, and anything else
    ''' becomes forward. Type 4 turns combining into averaging. Types 5 and 10 accept only
    ''' combining. Types 1, 2, 6 and 9 reject averaging, and also reject combining when the
    ''' group is mutually exclusive. All other types reject averaging. A rejected value becomes
    ''' unmanaged when StrictBehaviours is on, otherwise the legal value shown in each branch.
    ''' The same input can therefore validate differently after StrictBehaviours changes.
    ''' mgb_Any is handled like any other managed value.
    ''' </summary>
    Friend Function f_ValidateGroupBehaviour(ByVal e_Behaviour As enumManagedBehaviour, _
                                          ByVal b_IsMutex As Boolean, _
                                          ByVal e_Type As Mindjet.MindManager.Interop.MmMapMarkerGroupType) As enumManagedBehaviour
        'Custom group behaviours may be specified by end users using text fields (which is messy.)
        'This Function cleans up invalid entries
        'To conform to common behaviours
        'Calling parameters:  e_Behaviour   managed behaviour object
        '                     b_IsMutex     boolean, Is this group mutually-exclusive?
        '                     e_Type        type of map marker group
        'Returned value:      the validated behaviour
        'Unmanaged and hot-list only behaviours are always returned unchanged

        If Not e_Behaviour = Utilities.enumManagedBehaviour.mgb_Unmanaged And Not e_Behaviour = Utilities.enumManagedBehaviour.mgb_HotListOnly Then
            'Validate if this group is a legitimate one given current behaviours
            Select Case e_Type
                Case Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPriority
                    If Not e_Behaviour = Utilities.enumManagedBehaviour.mgb_OrderForwards And Not e_Behaviour = Utilities.enumManagedBehaviour.mgb_OrderReverse Then
                        e_Behaviour = Utilities.enumManagedBehaviour.mgb_OrderForwards
                    End If
                Case Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPercentage
                    If e_Behaviour = Utilities.enumManagedBehaviour.mgb_Combining Then
                        e_Behaviour = Utilities.enumManagedBehaviour.mgb_Averaging
                    End If
                Case Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeResource, _
                     Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel
                    ' This includes mgb_Any and both order behaviours; none of them survive
                    ' for these types.
                    If e_Behaviour <> Utilities.enumManagedBehaviour.mgb_Combining Then
                        'Force the field back to a legal behaviour
                        If o_Options.StrictBehaviours Then
                            e_Behaviour = Utilities.enumManagedBehaviour.mgb_Unmanaged
                        Else
                            e_Behaviour = Utilities.enumManagedBehaviour.mgb_Combining
                        End If
                    End If
                Case Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor, _
                     Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeFontColor, _
                     Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon, _
                     Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon
                    ' For a mutually exclusive group the non-strict fallback is forward order,
                    ' not combining.
                    If b_IsMutex And (e_Behaviour = Utilities.enumManagedBehaviour.mgb_Combining Or e_Behaviour = Utilities.enumManagedBehaviour.mgb_Averaging) Then
                        If o_Options.StrictBehaviours Then
                            e_Behaviour = Utilities.enumManagedBehaviour.mgb_Unmanaged
                        Else
                            e_Behaviour = Utilities.enumManagedBehaviour.mgb_OrderForwards
                        End If
                    ElseIf e_Behaviour = Utilities.enumManagedBehaviour.mgb_Averaging Then
                        'Force invalid averaging to unmanaged or combining
                        If o_Options.StrictBehaviours Then
                            e_Behaviour = Utilities.enumManagedBehaviour.mgb_Unmanaged
                        Else
                            e_Behaviour = Utilities.enumManagedBehaviour.mgb_Combining
                        End If
                    End If
                Case Else
                    If e_Behaviour = Utilities.enumManagedBehaviour.mgb_Averaging Then
                        If o_Options.StrictBehaviours Then
                            e_Behaviour = Utilities.enumManagedBehaviour.mgb_Unmanaged
                        Else
                            e_Behaviour = Utilities.enumManagedBehaviour.mgb_Combining
                        End If
                    End If
            End Select
        End If
        Return e_Behaviour

    End Function 'f_ValidateGroupBehaviour

    ''' <summary>
    ''' Types 1 to 4 are forced to mutually exclusive and types 5, 7, 8 and 10 to not exclusive.
    ''' Any other type keeps the value given.
    ''' </summary>
    Friend Function f_ValidateGroupMutex(ByVal e_GroupType As Mindjet.MindManager.Interop.MmMapMarkerGroupType, _
                                       ByVal b_GroupMutex As Boolean) As Boolean
        'Custom group mutability may be captured by over-riding the definition via text field.
        'This Function replaces illegal custom selections with legal ones for
        ' each map marker group type
        Dim b_Return As Boolean = b_GroupMutex
        Select Case e_GroupType
            Case Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor, _
                 Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeFontColor, _
                 Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPriority, _
                 Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPercentage
                If Not b_GroupMutex Then b_Return = True
            Case Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeResource, _
                 Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTag, _
                 Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTextMarker, _
                 Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel
                If b_GroupMutex Then b_Return = False
        End Select
        Return b_Return
    End Function 'f_ValidateGroupMutex

    ''' <summary>
    ''' Valid means validation leaves the behaviour unchanged, so unmanaged and hot-list only
    ''' are always valid. The parameter order here is type then mutex, the reverse of
    ''' f_ValidateGroupBehaviour.
    ''' </summary>
    Friend Function f_IsBehaviourValid(ByVal e_Behaviour As enumManagedBehaviour, _
                          ByVal e_Type As Mindjet.MindManager.Interop.MmMapMarkerGroupType, _
                          ByVal b_IsMutex As Boolean) As Boolean
        'Returns true if the group marker behaviour matches the preferred behaviour of the group type,
        'else False
        Return e_Behaviour = f_ValidateGroupBehaviour(e_Behaviour, b_IsMutex, e_Type)
    End Function ' f_IsBehaviourValid

    ''' <summary>
    ''' s_Suffix is never changed despite ByRef, and a constant passed here is copied by VB. An
    ''' empty suffix matches every name.
    ''' </summary>
    Friend Function f_TestGroupSuffix(ByVal s_Name As String, _
                          ByRef s_Suffix As String) As Boolean
        'Return whether group name has the given suffix
        'This is no longer indexed by chars, but by string
        'Params:  ByVal s_Name = the Mindmanager group name
        '         ByRef s_Suffix = the Suffix to be tested
        'Return:   Boolean
        Return (s_Name.EndsWith(s_Suffix, StringComparison.OrdinalIgnoreCase))
    End Function 'f_TestGroupSuffix

    ''' <summary>
    ''' Removes at most one suffix, tested in the same order as f_GroupBehaviourFromName. For
    ''' example, "Risk +*" becomes "Risk +".
    ''' </summary>
    Friend Function f_CleanGroupName(ByVal s_Name As String) As String
        Dim s_LastCheck As String = s_Name
        'Cut a behaviour suffix off the end of the group name, if there is one
        If f_TestGroupSuffix(s_LastCheck, T_SuffixHotListOnly) Then
            s_Name = s_Name.Substring(0, s_Name.Length - T_SuffixHotListOnly.Length).Trim
        ElseIf f_TestGroupSuffix(s_LastCheck, T_SuffixOrderForwards) Then
            s_Name = s_Name.Substring(0, s_Name.Length - T_SuffixOrderForwards.Length).Trim
        ElseIf f_TestGroupSuffix(s_LastCheck, T_SuffixOrderReverse) Then
            s_Name = s_Name.Substring(0, s_Name.Length - T_SuffixOrderReverse.Length).Trim
        ElseIf f_TestGroupSuffix(s_LastCheck, T_SuffixCombining) Then
            s_Name = s_Name.Substring(0, s_Name.Length - T_SuffixCombining.Length).Trim
        End If
        Return s_Name 'the cleaned name
    End Function 'f_CleanGroupName

    ''' <summary>
    ''' Types 1, 2, 3, 4, 5, 7 and 10 count as mandatory; 6, 8 and 9 do not.
    ''' </summary>
    Friend Function f_IsMandatoryGroupType(ByVal e_GroupType As Mindjet.MindManager.Interop.MmMapMarkerGroupType) As Boolean
        'This is just a convenient shortcut
        'Returns True if the group is of a mandatory type, which is defined as being created on every
        'new document without user intervention.
        Dim b_MandatoryType As Boolean
        Select Case e_GroupType
            Case Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeFillColor, _
                 Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeFontColor, _
                 Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPriority, _
                 Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTaskPercentage, _
                 Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeResource, _
                 Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTag, _
                 Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel
                b_MandatoryType = True
            Case Else
                b_MandatoryType = False
        End Select

        Return b_MandatoryType

    End Function 'f_IsMandatoryGroupType

    Friend Function f_BehaviourToSuffix(ByVal e_Behaviour As enumManagedBehaviour) As String
        'Map a pre-defined group behaviour to a suffix char
        'Unmanaged defaults to no suffix
        Dim s_Result As String = ""
        Select Case e_Behaviour
            Case enumManagedBehaviour.mgb_HotListOnly
                s_Result = T_SuffixHotListOnly
            Case enumManagedBehaviour.mgb_OrderForwards
                s_Result = T_SuffixOrderForwards
            Case enumManagedBehaviour.mgb_OrderReverse
                s_Result = T_SuffixOrderReverse
            ' Both behaviours map to "=", so reading this suffix back always gives combining.
            Case enumManagedBehaviour.mgb_Averaging, enumManagedBehaviour.mgb_Combining
                s_Result = T_SuffixCombining
                '(no default)
        End Select
        Return s_Result
    End Function 'f_BehaviourToSuffix

    Friend Function f_SuffixToBehaviour(ByVal s_Suffix As String) As enumManagedBehaviour
        'Map a group suffix to  pre-defined group behaviour
        'No suffix defaults to unmanaged
        Dim e_Behaviour As enumManagedBehaviour = enumManagedBehaviour.mgb_Unmanaged
        ' Any text other than a single suffix character, including "", gives unmanaged.
        s_Suffix = s_Suffix.Trim.ToUpper
        Select Case s_Suffix
            Case T_SuffixHotListOnly.ToUpper
                e_Behaviour = enumManagedBehaviour.mgb_HotListOnly
            Case T_SuffixOrderForwards.ToUpper
                e_Behaviour = enumManagedBehaviour.mgb_OrderForwards
            Case T_SuffixOrderReverse.ToUpper
                e_Behaviour = enumManagedBehaviour.mgb_OrderReverse
            Case T_SuffixCombining.ToUpper
                e_Behaviour = enumManagedBehaviour.mgb_Combining
            Case Else
        End Select
        Return e_Behaviour
    End Function 'f_SuffixToBehaviour

    Friend Function f_BehaviourToString(ByVal e_Behaviour As enumManagedBehaviour) As String
        'Return the string value of a managed behaviour from the knowledge base
        Dim s_Result As String
        ' Message numbers 30 to 35 must stay in step with these behaviours, and the suffix is
        ' passed as %1%. mgb_Any falls through to the unmanaged text.
        Select Case e_Behaviour
            Case enumManagedBehaviour.mgb_HotListOnly
                s_Result = f_GetMessage(31, T_SuffixHotListOnly) 'Hot-list only
            Case enumManagedBehaviour.mgb_OrderForwards
                s_Result = f_GetMessage(32, T_SuffixOrderForwards) 'Order by precedence
            Case enumManagedBehaviour.mgb_OrderReverse
                s_Result = f_GetMessage(33, T_SuffixOrderReverse) 'Order reverse precedence
            Case enumManagedBehaviour.mgb_Averaging
                s_Result = f_GetMessage(34, T_SuffixCombining) 'Averaging icons
            Case enumManagedBehaviour.mgb_Combining
                s_Result = f_GetMessage(35, T_SuffixCombining) 'Combining (multiple) icons
            Case Else
                s_Result = f_GetMessage(30) 'Unmanaged
        End Select
        Return s_Result
    End Function

#End Region

#Region "Image Utilities"
    Friend Function f_CleanImageName(ByVal s_IconName As String) As String
        'No image name can contain a dash, but MM natively uses this character,
        'so just change all dashes to underscores (does not affect the Icon Name)
        Return s_IconName.Replace("-", "_")
    End Function 'f_CleanImageName

    Friend Function f_ModifyBitmap(ByVal o_Bitmap As System.Drawing.Bitmap, ByVal i_ARGBValue As Integer) As Boolean
        'Replace every pure red pixel with the given colour
        Dim i_X As Integer
        Dim i_Y As Integer
        Dim m_Color As Color
        Dim b_Changed As Boolean = False
        For i_X = 0 To o_Bitmap.Width - 1
            For i_Y = 0 To o_Bitmap.Height - 1
                m_Color = o_Bitmap.GetPixel(i_X, i_Y)
                ' &HFFFF0000 is an Integer literal in VB, so it compares directly with ToArgb.
                ' Only fully opaque pure red matches, and red with any transparency is left
                ' alone. The bitmap is changed in place, and True means at least one pixel
                ' changed.
                If m_Color.ToArgb = &HFFFF0000 Then
                    m_Color = Color.FromArgb(i_ARGBValue)
                    o_Bitmap.SetPixel(i_X, i_Y, m_Color)
                    b_Changed = True
                End If
            Next i_Y
        Next i_X
        Return b_Changed
    End Function 'f_ModifyBitmap

#End Region

#Region "Misc Utilities"
    ''' <summary>
    ''' The "$" prefix equals T_SigSep2, as in f_SignWithString.
    ''' </summary>
    Friend Function f_SignWithInteger(ByVal i_1 As Integer) As String
        'Make an integer into a signature
        Return "$" & f_Hex(i_1, 0)
    End Function 'f_SignWithInteger

    ''' <summary>
    ''' Spaces and the characters ",", "/" and "$" are stripped, so the text after the leading
    ''' "$" cannot contain a list or signature separator. Example: "My List/2" gives "$MyList2".
    ''' The leading "$" equals T_SigSep2.
    ''' </summary>
    Friend Function f_SignWithString(ByVal s_1 As String) As String
        'Clean and make an object into a signature string
        Return "$" & s_1.Replace(" ", "").Replace(T_ListSep, "").Replace(T_SigSep1, "").Replace(T_SigSep2, "")
    End Function 'f_SignWithString
#End Region

#Region "Read and write per-document PowerMarkersMM9 Flags"
    Friend Function f_ReadDocSetting(ByVal m_Document As Mindjet.MindManager.Interop.Document, _
                                     ByVal s_Attribute As String, _
                                     ByVal b_Default As Boolean) As Boolean
        'Read a per-document boolean setting from the central topic attributes
        'Returns the setting, or b_Default if it is not present or cannot be read
        Try
            f_ReadDocSetting = b_Default
            With m_Document.CentralTopic
                If .HasAttributesNamespace(T_AddInNameSpace) Then
                    If .Attributes(T_AddInNameSpace).HasAttribute(s_Attribute) Then
                        ' Only a trimmed value of "1" reads True. Any other value that is
                        ' present, including "true", reads False rather than the default. A
                        ' missing namespace, a missing attribute or any error gives b_Default.
                        f_ReadDocSetting = (.Attributes(T_AddInNameSpace).GetAttributeValue(s_Attribute).Trim = "1")
                    End If
                End If
            End With
        Catch ex As Exception
            f_ReadDocSetting = b_Default
        End Try
    End Function 'f_ReadDocSetting

    ''' <summary>
    ''' Writes "1" or "0" under the add-in namespace on the central topic. Nothing is written
    ''' when the value read back, which falls back to b_Default, already matches. A setting
    ''' equal to its default therefore stays absent from a map that never stored it.
    ''' </summary>
    Friend Sub p_WriteDocSetting(ByVal m_Document As Mindjet.MindManager.Interop.Document, _
                      ByVal s_Attribute As String, _
                      ByVal b_Setting As Boolean, _
                      ByVal b_Default As Boolean)
        Dim b_Stop As Boolean
        Dim i_Setting As Integer = CInt(IIf(b_Setting, 1, 0))

        'Don't write this attribute to the stream if it is already the same as the current value
        If b_Setting <> f_ReadDocSetting(m_Document, s_Attribute, b_Default) Then
            'Write the attribute to the stream
            p_SuspendTopicEvents(b_Stop)
            Try
                ' Write errors are ignored, so a later f_ReadDocSetting still returns whatever
                ' was stored before, or b_Default.
                m_Document.CentralTopic.Attributes(T_AddInNameSpace).SetAttributeValue(s_Attribute, i_Setting.ToString)
            Catch ex As Exception
            End Try
            ' Events are restored with the same b_Stop even when the write fails, because the
            ' error is swallowed above.
            p_RestoreTopicEvents(b_Stop)
        End If

    End Sub 'p_WriteDocSetting

#End Region

#Region "Conversions between boolean and extended boolean"
    Friend Function f_BoolToExbool(ByVal b_Boolean As Boolean) As enumExtendedBoolean
        If b_Boolean Then
            Return enumExtendedBoolean.exb_True
        Else
            Return enumExtendedBoolean.exb_False
        End If
    End Function 'f_BoolToExbool

    Friend Function f_ExboolToBool(ByVal b_Exbool As enumExtendedBoolean) As Boolean
        ' exb_Neither reads as False.
        Return b_Exbool = enumExtendedBoolean.exb_True
    End Function 'f_ExboolToBool
#End Region

#Region "Release COM objects on close"
    Friend Sub p_ReleaseComObject(ByVal m_Object As Object)
        'Safely release a COM object from memory
        If Not (m_Object Is Nothing) Then
            ' Non-COM objects are ignored. ReleaseComObject lowers the runtime wrapper's
            ' count, so other references to the same wrapper must not be used afterwards.
            If Marshal.IsComObject(m_Object) Then
                Marshal.ReleaseComObject(m_Object)
            End If
        End If
    End Sub 'p_ReleaseComObject
#End Region

#Region "Errors and failsafe"
    Friend Function f_Error(ByVal s_1 As String) As String
        'Insert failsafe in given string
        'This is marked with a pre-defined marker
        'which ideally should not be altered, as it is a reserved value
        'for localised strings.
        If Not f_IsError(s_1) Then
            ' The marker is added only once, so f_Error can be applied repeatedly to the same
            ' text.
            Return T_ErrorMarker & s_1
        Else
            Return s_1
        End If
    End Function 'f_Error

    ''' <summary>
    ''' s_1 must not be Nothing.
    ''' </summary>
    Friend Function f_IsError(ByVal s_1 As String) As Boolean
        'Is a string an error message?
        'See also f_CleanError(ByVal s_1 As String) As String
        Return s_1.StartsWith(T_ErrorMarker)
    End Function 'f_IsError

    Friend Function f_CleanError(ByVal s_1 As String) As String
        'If a string is an error message, pass back a clean string
        If f_IsError(s_1) Then
            ' Removes a single marker, which is all that f_Error ever adds.
            Return s_1.Substring(T_ErrorMarker.Length, s_1.Length - (T_ErrorMarker.Length))
        Else
            Return s_1
        End If
    End Function 'f_CleanError
#End Region

#Region "Hex Dump"
    Public Function f_HexDump(ByVal s_Text As String) As String
        'Hex-dump any input string including null and high-order strings
        'Can be used to find hidden <w-space> characters in drop-down menus
        'and (in debug mode) possible problems in message box strings
        'Output is in columns of 16 characters as per the IBM HEX-DUMP
        'utility for the more mature MVS types
        Dim i As Integer 'Pointer to current character index
        Dim c As Integer 'Read-back of ASCII character code
        Dim s_Hex As String = ""   'Building HEX code string
        Dim o As Integer = 0       'Character counter for HEX output (<= 16)
        Dim l As Integer = 0       'Total length of HEX string. Must break at 54
        Dim s_List As String       'String current list stored
        Dim s_Char As String       'Character currently being read
        Dim s_Ascii As String = "" 'String latest ASCII value stored
        For i = 0 To s_Text.Length - 1
            'clean the string into readable ASCII
            s_Char = s_Text.Substring(i, 1)
            c = Asc(s_Char)
            ' Right keeps only the last two hex digits. A code above &HFF, which Asc can
            ' return for a double-byte character, therefore shows only its low byte.
            s_List = Right("0" & Hex(c), 2) & " "
            s_Hex &= s_List
            l += s_List.Length
            'Note: c > 127 are high level graphic characters
            If c < 32 Or c > 127 Then
                s_Ascii &= "."
            Else
                s_Ascii &= s_Char
            End If
            'make the string look like it came from VMS
            o += 1
            ' A row closes after 16 characters or at the last character. Sixteen codes of
            ' three characters each fill 48 columns, padded to 54 before the text column. A
            ' partial last row is padded the same way. An empty input returns "".
            If o >= 16 Or i = s_Text.Length - 1 Then
                Do While l < 54
                    s_Hex &= " "
                    l += 1
                Loop
                s_Hex &= s_Ascii & vbCrLf
                o = 0
                l = 0
                s_Ascii = ""
            End If
        Next i
        Return s_Hex
    End Function 'f_HexDump
#End Region

#Region "Control safe image strip definitions"
    Friend Sub p_ResetControlStripURIs()
        'Set to an indeterminate state to force a reload
        s_ControlStripURIs = Nothing
        i_ControlStripURIs = -1
    End Sub 'p_ResetControlStripURIs

    Friend Function f_HasControlStripType(ByVal m_Topic As Mindjet.MindManager.Interop.Topic) As Boolean
        'Does this topic have a control strip?
        'Test for all registered control strip types
        Dim m_Type As Mindjet.MindManager.Interop.ControlStripType
        Dim i As Integer
        ' -1 means not yet loaded. After loading, 0 means no types are registered, and the
        ' registry is not read again until p_ResetControlStripURIs is called.
        If i_ControlStripURIs < 0 Then
            i_ControlStripURIs = 0
            If m_MindManager.ControlStripTypeRegistry.Count > 0 Then
                'Add in all URI to the array for control strip types
                For Each m_Type In m_MindManager.ControlStripTypeRegistry
                    ReDim Preserve s_ControlStripURIs(i_ControlStripURIs)
                    s_ControlStripURIs(i_ControlStripURIs) = m_Type.Uri
                    i_ControlStripURIs += 1
                Next
            End If
        End If
        f_HasControlStripType = False
        ' Any error raised by the topic is taken to mean it has no control strip.
        If i_ControlStripURIs > 0 Then
            Try
                For i = 0 To i_ControlStripURIs - 1
                    If m_Topic.ContainsControlStripType(s_ControlStripURIs(i)) Then
                        f_HasControlStripType = True
                        Exit For
                    End If
                Next
            Catch ex As Exception
                'failed to get data--no big deal
            End Try
        End If
    End Function 'f_HasControlStripType
#End Region

End Module
#End Region

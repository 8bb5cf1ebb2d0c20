' Sets up the add-in's per-user files once per build. Install first checks that MindManager's
' Icons, Markers and Templates folders exist. It then copies each resource folder from the "sys"
' directory beside the assembly into a subfolder, named after the add-in, inside the matching
' MindManager library folder. It records the build string in o_Options.InitComplete, and that
' stored value is what Ready compares against. Uninstall clears that value and then deletes the
' installed subfolders, asking the user first. Every step writes through p_Log to both the trace
' pane and an in-memory log. A separate routine can add or remove template maps as "Map Favorites"
' registry entries.
Option Compare Binary
Option Explicit On
Option Strict On

Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Strings
Imports Microsoft.VisualBasic.DateAndTime
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Array

Imports Mindjet.MindManager.Interop
Imports System.Runtime.InteropServices.Marshal

Imports System.Windows.Forms

Imports System.IO
Imports System.Text
Imports Microsoft.Win32

Friend Class clsPerUserInit
  '============================================================================
  '  Initialise user PowerMarkers install, once per build, in MM Directories
  '
  '  Update history:
  '    17-Jan-09 1.0.1 Initial version, adapted from PM8.
  '    18-Jan-09 1.0.1 Add SourcePackageDir to open code.
  '============================================================================
  '
  Private Const T_SourceSubDir As String = "sys"
  '
  Private Const T_FileTypeMapTemplate As String = "*.mmat"
  Private Const T_FileTypeMapPart As String = "*.mmmp"
  Private Const T_FileTypeMapStyle As String = "*.mmas"
  Private Const T_FileTypeMarkerList As String = "*.mmms"
  ''' <summary>
  ''' f_FileTypeByResource returns this all-files pattern for every library folder, so the copy step
  ''' applies no type filter.
  ''' </summary>
  Private Const T_FileTypeAll As String = "*.*"
  '
  Private Const T_MapFavPathValueName As String = "Path"
  ''' <summary>
  ''' Favorite subkey names are this preamble, a three-digit number and the postamble; index 7 gives
  ''' "Favorite (007)".
  ''' </summary>
  Private Const T_MapFavoriteKeyNamePreamble As String = "Favorite ("
  Private Const T_MapFavoriteKeyNamePostamble As String = ")"
  '
  Private s__SourcePackageDir As String = ""
  '
  Private i__DirectoriesChecked As Integer = 0
  ''' <summary>
  ''' These counters are reset at the start of each resource-package run. They add up across all
  ''' recursive f_CopyDirectory calls and are reported once at the end of an install.
  ''' </summary>
  Private i__DirectoriesCreated As Integer = 0
  Private i__FilesChecked As Integer = 0
  Private i__FilesCopied As Integer = 0
  '
  Private sb_InitialisationLog As New StringBuilder
  '
  Private s__StatusMessage As String = ""
  '
  '
  Friend Sub New()
    MyBase.New()
  End Sub
  Friend Sub Destroy()
    sb_InitialisationLog = Nothing
  End Sub
  Friend ReadOnly Property SourcePackageDir() As String
    Get
      ' Resolved lazily and cached. When the "sys" folder is missing, the cache stays empty, so
      ' the next read checks the disk again.
      Dim o_Info As DirectoryInfo
      '
      If s__SourcePackageDir.Length = 0 Then
        o_Info = New DirectoryInfo(Path.Combine(
                     f_GetAssemblyPath(), T_SourceSubDir))
        If o_Info.Exists = True Then
          '
          s__SourcePackageDir = o_Info.FullName
          '
        Else
          s__SourcePackageDir = ""
        End If
        o_Info = Nothing
      End If
      '
      SourcePackageDir = s__SourcePackageDir
      '
    End Get
  End Property
  Friend ReadOnly Property Ready() As Boolean
    '--------------------------------------------------------------------------
    '  True only if all necessary set up completed successfully
    '--------------------------------------------------------------------------
    Get
      ' True only when the stored build string equals the running build. A new build therefore
      ' reads as not ready until Install runs again, and so does any failed or cleared install.
      Ready = (o_Options.InitComplete = f_GetPMBuild())
    End Get
  End Property
  Friend Property StatusMessage() As String
    Get
      StatusMessage = s__StatusMessage
    End Get
    Set(ByVal s_Value As String)
      ' Logging happens before the value is stored, so every status message also lands in the
      ' trace pane and in InitialisationLog.
      p_Log(clsTracePane.enumTraceLevel.trl_Normal, s_Value)
      s__StatusMessage = s_Value
    End Set
  End Property
  ''' <summary>
  ''' The ElseIf chain runs the steps in order and stops at the first one that fails, showing its
  ''' message. InitComplete is written only when every step succeeds, so a failure leaves the
  ''' earlier value in place. b_ForcedUpdate skips the already-complete shortcut, and the log is
  ''' cleared first so it holds only this run.
  ''' </summary>
  Friend Sub Install(ByVal b_ForcedUpdate As Boolean)
    '--------------------------------------------------------------------------
    '  Installing
    '--------------------------------------------------------------------------
    sb_InitialisationLog.Length = 0
    '
    If b_ForcedUpdate = False And o_Options.InitComplete = f_GetPMBuild Then
      '
      StatusMessage = f_Format("Initialisation already complete " & _
                               "for build %1%", f_GetPMBuild)
      '
    ElseIf f_MindManagerInitComplete = False Then
      '
      StatusMessage = f_GetMessage(360)
      '
    ElseIf f_PUI_ResourcePackage(True) = False Then
      '
      StatusMessage = f_GetMessage(361)
      '
    ElseIf f_PUI_MM9Templates(True) = False Then
      '
      StatusMessage = f_GetMessage(362)
      '
    Else
      '
      o_Options.InitComplete = f_GetPMBuild()
      '
      StatusMessage = f_Format("Initialisation for build %1% " & _
                               "completed OK", f_GetPMBuild())
      '
    End If
    '
  End Sub
  ''' <summary>
  ''' InitComplete is cleared before any step runs, so Ready becomes False even if uninstalling then
  ''' fails. Templates are removed before the resource package, the reverse of the install order.
  ''' </summary>
  Friend Sub Uninstall()
    '--------------------------------------------------------------------------
    '  Uninstalling
    '--------------------------------------------------------------------------
    sb_InitialisationLog.Length = 0
    '
    o_Options.InitComplete = ""
    '
    If f_MindManagerInitComplete = False Then
      '
      StatusMessage = "Uninitialisation failed: " & _
                      "MindManager initialisation is incomplete"
      '
    ElseIf f_PUI_MM9Templates(False) = False Then
      '
      StatusMessage = "Uninitialisation failed: cannot uninstall Template Maps"
      '
    ElseIf f_PUI_ResourcePackage(False) = False Then
      '
      StatusMessage = "Uninitialisation failed: cannot uninstall Resource Package"
      '
    Else
      p_Log(clsTracePane.enumTraceLevel.trl_Debug, "Uninstall complete")
      '
      StatusMessage = "Uninitialisation completed OK"
      '
    End If
    '
  End Sub
  Private Function f_MindManagerInitComplete() As Boolean
    ' The three checks are nested, so the first missing folder stops the rest, and each check logs
    ' its own result verbosely.
    Dim b_Checked As Boolean = False
    '
    p_Log(clsTracePane.enumTraceLevel.trl_Debug, _
          f_Format("Checking for MindManager initialisation"))
    '
    If f_MMDirectoryExists(MmDirectory.mmDirectoryIcons, True) Then
      ' Markers is checked only after Icons was found.
      If f_MMDirectoryExists(MmDirectory.mmDirectoryMarkers, True) Then
        If f_MMDirectoryExists(MmDirectory.mmDirectoryTemplates, True) Then
          '
          b_Checked = True
          '
        End If
      End If
    End If
    '
    f_MindManagerInitComplete = b_Checked
    '
  End Function
  ''' <summary>
  ''' Any exception from MindManager's path lookup or from the existence test counts as "not found".
  ''' An empty path also counts as missing. b_Verbose controls both the debug line and the error
  ''' line.
  ''' </summary>
  Private Function f_MMDirectoryExists(ByVal e_MmDirectory As _
                                       MmDirectory, ByVal b_Verbose As Boolean) As Boolean
    '--------------------------------------------------------------------------
    '  Check that directory's existence, log result
    '--------------------------------------------------------------------------
    Dim o_Info As DirectoryInfo
    Dim s_Path As String = ""
    Dim b_DirectoryExists As Boolean
    '
    b_DirectoryExists = False
    '
    Try
      '
      s_Path = m_MindManager.Path(e_MmDirectory)
      '
      If b_Verbose Then
        p_Log(clsTracePane.enumTraceLevel.trl_Debug, f_Format( _
              "Checking for MindManager folder %1% <%2%>", e_MmDirectory.ToString, _
              s_Path))
      End If
      '
      If s_Path.Length > 0 Then
        '
        b_DirectoryExists = Directory.Exists(s_Path)
        '
      End If
      '
    Catch As_DirectoryException As Exception
      '
      b_DirectoryExists = False
      '
    End Try
    '
    If b_DirectoryExists = False Then
      '
      If b_Verbose Then
        p_Log(clsTracePane.enumTraceLevel.trl_ERROR, f_Format( _
              "Checking MM Folder <%1%>: Failed to find <%2%>", e_MmDirectory.ToString, _
              s_Path))
      End If
      '
    End If
    '
    f_MMDirectoryExists = b_DirectoryExists
    '
  End Function
  ''' <summary>
  ''' The argument is not consulted; every resource type gets the all-files pattern.
  ''' </summary>
  Private Function f_FileTypeByResource(ByVal e_MmDirectory As MmDirectory) _
                                        As String
    '----------------------------------------------------------------------------
    '  Return file type filter for specified resource
    '----------------------------------------------------------------------------
    Dim s_Type As String
    '
    s_Type = T_FileTypeAll
    '
    f_FileTypeByResource = s_Type
    '
  End Function
  ''' <summary>
  ''' Takes the last name in MindManager's library folder path and looks for a folder of that name
  ''' under SourcePackageDir. For a library path ending in "\Icons\", the trailing separator is
  ''' dropped, "Icons" is extracted and the result is SourcePackageDir\Icons. Returns an empty
  ''' string when the library folder or the source folder is missing, or when an error occurs.
  ''' </summary>
  Private Function f_SourcePackageSubDir(ByVal e_MmDirectory As MmDirectory) _
                                          As String
    '---------------------------------------------------------------------------
    '  Return source package subdirectory path name
    '---------------------------------------------------------------------------
    Dim s_SubDirPath As String
    Dim s_LibrarySubdir As String = ""
    ' Reading the property here resolves and caches the package directory, or retries it if it is
    ' still empty.
    Dim s_SubDirBase As String = SourcePackageDir
    Dim o_Info As DirectoryInfo
    Dim s_DirectorySeparator As String = _
          Path.DirectorySeparatorChar
    Dim i_Separator As Integer
    '
    s_SubDirPath = ""
    '
    Try
      '
      If f_MMDirectoryExists(e_MmDirectory, False) Then
        '
        s_LibrarySubdir = m_MindManager.Path(e_MmDirectory)
        '
        If s_LibrarySubdir.EndsWith(s_DirectorySeparator) Then
          ' The trailing separator must go first; otherwise LastIndexOf would find it and the
          ' extracted name would be empty.
          s_LibrarySubdir = s_LibrarySubdir.Substring(0, _
                s_LibrarySubdir.Length - s_DirectorySeparator.Length)
        End If
        '
        i_Separator = s_LibrarySubdir.LastIndexOf(s_DirectorySeparator)
        ' With no separator there is no last path component to extract, so the result stays empty.
        If i_Separator < 0 Then
          p_Log(clsTracePane.enumTraceLevel.trl_ERROR, _
                f_Format("Invalid MindManager library subdirectory path <%1%>", _
                         s_LibrarySubdir))
        Else
          s_LibrarySubdir = s_LibrarySubdir.Substring( _
                            i_Separator + s_DirectorySeparator.Length)
          ' The matching source folder is the package directory plus that single folder name.
          s_SubDirBase = Path.Combine(s_SubDirBase, s_LibrarySubdir)
          o_Info = New DirectoryInfo(s_SubDirBase)
          If o_Info.Exists = False Then
            p_Log(clsTracePane.enumTraceLevel.trl_ERROR, _
                  f_Format( _
                  "Source package subdirectory <%1%> not found", s_SubDirBase))
          Else
            ' Only a folder that exists on disk is returned; callers treat an empty result as
            ' "nothing to copy".
            s_SubDirPath = s_SubDirBase
            p_Log(clsTracePane.enumTraceLevel.trl_Debug, _
                  f_Format("Source package subdirectory for %1% " & _
                  "resources is <%2%>", e_MmDirectory.ToString, s_SubDirBase))
          End If
          o_Info = Nothing
        End If
      End If
      '
    Catch As_Exception As Exception
      '
      p_Log(clsTracePane.enumTraceLevel.trl_ERROR, _
            f_Format("Error while finding source package " & _
            "subdirectory:%n%%1%", as_Exception.Message))
      '
    End Try
    '
    f_SourcePackageSubDir = s_SubDirPath
    '
  End Function
  ''' <summary>
  ''' The destination is MindManager's own library folder plus a subfolder named by the add-in's
  ''' display-name resource. It is empty when the library folder is missing, and this function does
  ''' not create it.
  ''' </summary>
  Private Function f_DestLibrarySubDir(ByVal e_MmDirectory As _
                                      MmDirectory, ByVal b_Verbose As Boolean) As String
    '---------------------------------------------------------------------------
    '  Return destination library directory path name
    '---------------------------------------------------------------------------
    Dim s_SubDirPath As String = ""
    '
    If f_MMDirectoryExists(e_MmDirectory, b_Verbose) Then
      '
      s_SubDirPath = Path.Combine(m_MindManager.Path(e_MmDirectory), _
                     My.Resources.T_AddInDisplayName)
      '
    End If
    '
    f_DestLibrarySubDir = s_SubDirPath
    '
  End Function
  ''' <summary>
  ''' Handles eight library folders in a fixed order. And evaluates both operands, so every folder
  ''' is processed even after one of them fails, and one failure makes the whole package fail. The
  ''' count summary is logged only when installing.
  ''' </summary>
  Private Function f_PUI_ResourcePackage(ByVal b_Installing As Boolean) As Boolean
    '----------------------------------------------------------------------------
    '  Installing/uninstalling Resource Package
    '----------------------------------------------------------------------------
    Dim b_Complete As Boolean = True
    Dim s_Headline As String = My.Resources.T_AddInDisplayName
    '
    If b_Complete Then
      '
      i__DirectoriesChecked = 0
      ' Reset here so the summary logged at the end covers only this run over all eight folders.
      i__DirectoriesCreated = 0
      i__FilesChecked = 0
      i__FilesCopied = 0
      '
      '-------------------------------------------------------------------------
      '  Work out what's going where
      '-------------------------------------------------------------------------
      '
      b_Complete = b_Complete And f_CopyToLibrary(
                   MmDirectory.mmDirectoryStyles, b_Installing)
      b_Complete = b_Complete And f_CopyToLibrary(
                   MmDirectory.mmDirectoryIcons, b_Installing)
      b_Complete = b_Complete And f_CopyToLibrary(
                   MmDirectory.mmDirectoryMapParts, b_Installing)
      b_Complete = b_Complete And f_CopyToLibrary(
                   MmDirectory.mmDirectoryMacros, b_Installing)
      b_Complete = b_Complete And f_CopyToLibrary(
                   MmDirectory.mmDirectoryMarkers, b_Installing)
      b_Complete = b_Complete And f_CopyToLibrary(
                   MmDirectory.mmDirectoryImages, b_Installing)
      b_Complete = b_Complete And f_CopyToLibrary(
                   MmDirectory.mmDirectoryBackgrounds, b_Installing)
      ' Templates are handled last, after the other seven folders.
      b_Complete = b_Complete And f_CopyToLibrary(
                   MmDirectory.mmDirectoryTemplates, b_Installing)
      '
      If b_Installing Then
        '
        If b_Complete Then
          '
          p_Log(clsTracePane.enumTraceLevel.trl_Debug, _
                f_Format("%1% directories checked, %2% directories " & _
                "created, %3% files checked, %4% files copied", _
                i__DirectoriesChecked.ToString, i__DirectoriesCreated.ToString, _
                i__FilesChecked.ToString, i__FilesCopied.ToString))
          '
        Else
          '
          b_Complete = False
          '
        End If
      End If
    End If
    '
    f_PUI_ResourcePackage = b_Complete
    '
  End Function
  ''' <summary>
  ''' Installing needs both a source and a destination folder, while uninstalling needs only the
  ''' destination; a missing folder leaves nothing to do. Returns False when the copy or the
  ''' deletion fails, the user declines deletion, or an exception occurs.
  ''' </summary>
  Private Function f_CopyToLibrary(ByVal e_MmDirectory As MmDirectory, ByVal _
                                   b_Installing As Boolean) As Boolean
    '--------------------------------------------------------------------------
    '  Copy package subdirectory to destination library directory
    '--------------------------------------------------------------------------
    Dim b_OK As Boolean = True
    Dim s_SourceSubDir As String
    Dim s_DestinationSubDir As String
    '
    Try
      '
      s_SourceSubDir = f_SourcePackageSubDir(e_MmDirectory)
      ' Non-verbose, so a missing library folder is not logged as an error at this point; it just
      ' leaves nothing to do.
      s_DestinationSubDir = f_DestLibrarySubDir(e_MmDirectory, False)
      '
      If b_Installing Then
        '
        If s_SourceSubDir.Length > 0 Then
          If s_DestinationSubDir.Length > 0 Then
            ' Copies recursively, including subfolders. The filter comes from
            ' f_FileTypeByResource, which gives all files.
            b_OK = f_CopyDirectory(s_SourceSubDir, s_DestinationSubDir, _
                   True, f_FileTypeByResource(e_MmDirectory))
          End If
        End If
        '
      Else ' Delete installed subdir
        If s_DestinationSubDir.Length > 0 Then
          ' Deletion asks the user each time, so an uninstall can show one Yes/No prompt for each
          ' installed folder that exists.
          b_OK = f_DeleteDirectory(s_DestinationSubDir, True)
        End If
      End If
      '
    Catch As_Exception As Exception
      '
      p_Log(clsTracePane.enumTraceLevel.trl_ERROR, _
            f_Format("Error while copying %1% resources to " & _
            "library:%n%%2%", e_MmDirectory.ToString, as_Exception.Message))
      '
      b_OK = False
      '
    End Try
    '
    f_CopyToLibrary = b_OK
    '
  End Function
  ''' <summary>
  ''' Copies one directory level, then calls itself for each subfolder with the same filter. A file
  ''' is copied when the target does not exist or is more than ten seconds older than the source.
  ''' The destination folder is created when needed. The first failure stops the rest of the work,
  ''' including the remaining files and subfolders, and makes the result False. The module counters
  ''' are updated along the way.
  ''' </summary>
  Private Function f_CopyDirectory(ByVal s_SourceDir As String, ByVal _
                                   s_DestDir As String, ByVal b_CopySubDirs As Boolean, ByVal _
                                   s_Type As String) As Boolean
    '--------------------------------------------------------------------------
    '  Copies the specified directory to the new location
    '
    '  Based on an article at
    '    http://msdn.microsoft.com/en-us/library/bb762914.aspx
    '  Content newer than its counterpart on disk is identified by
    '  comparing last write times:
    '
    '    If Abs(DateDiff("s",localFile.LastWriteTime, _
    '                   ftpFile.LastWriteTime.ToLocal)) > 10
    '--------------------------------------------------------------------------
    Dim b_OK As Boolean = True
    Dim o_SourceInfo As DirectoryInfo
    Dim o_DestInfo As DirectoryInfo = Nothing
    Dim o_SubDirInfo As DirectoryInfo
    Dim o_FileInfo As FileInfo = Nothing
    Dim o_NewerFile As FileInfo = Nothing
    Dim o_FileInfos() As FileInfo
    Dim s_FilePath As String = ""
    Dim b_FileIsNewer As Boolean = False
    '
    p_Log(clsTracePane.enumTraceLevel.trl_Debug, f_Format( _
          "Copying %1% files in directory <%2%> to <%3%>", s_Type, s_SourceDir, _
          s_DestDir))
    '
    '-------------------------------------------------------------------------
    '  Create directory objects
    '-------------------------------------------------------------------------
    '
    Try
      '
      o_SourceInfo = New DirectoryInfo(s_SourceDir)
      ' The DirectoryInfo constructors throw on a malformed path; that is caught below and turns
      ' into a failed copy without touching the disk.
      o_DestInfo = New DirectoryInfo(s_DestDir)
      '
    Catch As_Exception As Exception
      p_Log(clsTracePane.enumTraceLevel.trl_ERROR, f_Format( _
            "Failed to create DirectoryInfo objects:%n%%1%", _
            as_Exception.Message))
      '
      b_OK = False
      '
    End Try
    '
    If b_OK Then
      ' A missing source fails the copy; callers only get here after confirming the source exists,
      ' so this matters mainly for the recursive calls.
      If o_SourceInfo.Exists = False Then
        p_Log(clsTracePane.enumTraceLevel.trl_ERROR, _
              f_Format("Source directory <%1%> does not exist", o_SourceInfo.FullName))
        b_OK = False
      End If
    End If
    '
    If b_OK Then
      '
      i__DirectoriesChecked += 1
      '
      Try
        '
        If o_DestInfo.Exists = False Then
          p_Log(clsTracePane.enumTraceLevel.trl_Debug, f_Format( _
                "Creating destination directory <%1%>", o_DestInfo.FullName))
          ' Create makes any missing parent folders as well, so a deep destination path needs no
          ' separate setup.
          o_DestInfo.Create()
          i__DirectoriesCreated += 1
        Else
          p_Log(clsTracePane.enumTraceLevel.trl_Debug, f_Format( _
                "Destination directory <%1%> already exists", o_DestInfo.FullName))
        End If
        '
      Catch as_Exception As Exception
        p_Log(clsTracePane.enumTraceLevel.trl_ERROR, f_Format( _
              "Cannot create destination directory <%1%>", o_DestInfo.FullName))
        b_OK = False
      End Try
      '
    End If
    '
    '-----------------------------------------------------
    '  Copy the files from the parent base directory
    '-----------------------------------------------------
    '
    If b_OK Then
      '
      o_FileInfos = o_SourceInfo.GetFiles(s_Type)
      ' Reset before the loop; b_FileIsNewer is also cleared on each pass so a previous file's
      ' decision cannot carry over.
      o_FileInfo = Nothing
      o_NewerFile = Nothing
      b_FileIsNewer = False
      '
      For Each o_FileInfo In o_FileInfos
        '
        s_FilePath = Path.Combine(o_DestInfo.FullName, o_FileInfo.Name)
        '
        i__FilesChecked += 1
        '
        Try
          b_FileIsNewer = False
          If File.Exists(s_FilePath) Then
            o_NewerFile = New FileInfo(s_FilePath)
            ' DateDiff gives source time minus target time in seconds. With the target written at
            ' 100 s, a source written at 115 s gives 15, which is above 10, so the file is
            ' replaced. A source written at 105 s gives 5 and the target is kept, and an older
            ' source gives a negative value and is also kept. The ten-second margin absorbs small
            ' timestamp differences between file systems.
            If DateDiff(DateInterval.Second, o_NewerFile.LastWriteTime, _
                        o_FileInfo.LastWriteTime) > 10 Then
              p_Log(clsTracePane.enumTraceLevel.trl_Debug, _
                    f_Format("Replacing existing file <%1%> with newer " & _
                             "version", s_FilePath))
              ' Overwriting is allowed because CopyTo below is called with overwrite set to True.
              b_FileIsNewer = True
            Else
              p_Log(clsTracePane.enumTraceLevel.trl_Debug, f_Format( _
                    "File already exists at <%1%>", s_FilePath))
            End If
          Else
            ' A file missing at the destination is always copied.
            b_FileIsNewer = True
          End If
          '
          If b_FileIsNewer Then
            '
            p_Log(clsTracePane.enumTraceLevel.trl_Debug, f_Format( _
                  "Copying file <%1%> to <%2%>", o_FileInfo.FullName, s_FilePath))
            '
            o_FileInfo.CopyTo(s_FilePath, True)
            '
            i__FilesCopied += 1
          End If
          '
        Catch As_Exception As Exception
          p_Log(clsTracePane.enumTraceLevel.trl_ERROR, f_Format( _
                "Failed to copy file <%1%> to <%2%>%n%%3%", _
                o_FileInfo.FullName, s_FilePath, as_Exception.Message))
          ' One failed file marks the whole directory copy as failed.
          b_OK = False
        End Try
        '
        If b_OK = False Then
          ' Stopping here also skips the subfolder pass below, because that pass also tests b_OK.
          Exit For
        End If
        '
      Next
      '
      o_FileInfos = Nothing
      o_FileInfo = Nothing
      o_NewerFile = Nothing
      '
    End If
    '
    '-------------------------------------
    '  Copy subdirectory files
    '-------------------------------------
    '
    If b_OK And b_CopySubDirs Then
      '
      For Each o_SubDirInfo In o_SourceInfo.GetDirectories
        '
        s_FilePath = Path.Combine(o_DestInfo.FullName, _
                                  o_SubDirInfo.Name)
        ' Each recursive call counts its own directory and files in the shared counters; the first
        ' failing subfolder ends the loop.
        b_OK = f_CopyDirectory(o_SubDirInfo.FullName, _
               s_FilePath, b_CopySubDirs, s_Type)
        '
        If b_OK = False Then
          Exit For
        End If
        '
      Next
      '
      o_SubDirInfo = Nothing
      '
    End If
    '
    o_SourceInfo = Nothing
    o_DestInfo = Nothing
    '
    f_CopyDirectory = b_OK
    '
  End Function
  ''' <summary>
  ''' Returns True when the folder was deleted or was not there. A "No" answer or a failed
  ''' deletion returns False. Delete(True) removes all contents.
  ''' </summary>
  Private Function f_DeleteDirectory(ByVal s_Path As String, ByVal b_AskPermission As Boolean) As Boolean
    '--------------------------------------------------------------------------
    '  Delete the specified folder and all of its contents, evetually
    '--------------------------------------------------------------------------
    Dim o_Info As DirectoryInfo = New DirectoryInfo(s_Path)
    Dim b_DeleteOK As Boolean = True
    ' Starts as True when the folder is absent, so "nothing to delete" counts as success.
    Dim b_DeleteDone As Boolean = Not o_Info.Exists
    '
    If o_Info.Exists = True Then
      '
      If b_AskPermission Then
        ' Only an explicit Yes allows the delete; No leaves the folder and makes the function
        ' return False.
        b_DeleteOK = (MsgBox(f_Format( _
                     "Delete this directory and its contents?%n%%n%%1%", _
                     o_Info.FullName), _
                     MsgBoxStyle.Question Or MsgBoxStyle.YesNo, _
                     My.Resources.T_AddInDisplayName) = MsgBoxResult.Yes)
      End If
      '
      If b_DeleteOK Then
        Try
          ' Recursive delete; any file that cannot be removed throws and is reported as a failure.
          o_Info.Delete(True)
          p_Log(clsTracePane.enumTraceLevel.trl_Debug, f_Format( _
                "Deleted entire directory <%1%>", o_Info.FullName))
          b_DeleteDone = True
        Catch as_Exception As Exception
          p_Log(clsTracePane.enumTraceLevel.trl_ERROR, f_Format(
                "Error while deleting folder <%1%>%n%%2%", _
                o_Info.FullName, as_Exception.Message))
          b_DeleteDone = False
        End Try
      End If
    End If
    '
    o_Info = Nothing
    '
    f_DeleteDirectory = b_DeleteDone
    '
  End Function
  ''' <summary>
  ''' Registers each *.mmat map found in the installed templates folder as a MindManager "Map
  ''' Favorites" subkey under the current user's registry hive, each subkey holding a Path value.
  ''' Uninstalling removes every subkey that points to those maps. If the destination folder or the
  ''' registry key is missing, it does nothing and returns True. The maps are read from the
  ''' installed destination, not from the package. Install therefore depends on the files having
  ''' been copied already, and uninstall on them not yet having been deleted.
  ''' </summary>
  Private Function f_PUI_MM8Templates(ByVal b_Installing As Boolean) As Boolean
    '--------------------------------------------------------------------------
    '  Install or uninstall MM8 Template Maps
    '--------------------------------------------------------------------------
    Dim b_Complete As Boolean = True
    Const T_MapFavoritesKeyName As String = "Software\Mindjet\MindManager\9\Template\Map Favorites"
    Dim s_Activity As String = ""
    Dim i_Favorite As Integer
    ' Starts at 0, so the first new favorite is "Favorite (000)" when no numbered subkeys exist.
    Dim i_NextFavorite As Integer
    Dim o_MapFavoritesKey As RegistryKey = Nothing
    Dim o_MapFavoriteKey As RegistryKey = Nothing
    Dim o_DestinationDir As DirectoryInfo
    Dim o_TemplateMaps() As FileInfo
    Dim o_TemplateMap As FileInfo = Nothing
    Dim s_MapFavoriteKeyName As String
    Dim s_SubKeys() As String
    Dim s_DestinationDir As String
    '
    s_DestinationDir = f_DestLibrarySubDir( _
                       MmDirectory.mmDirectoryTemplates, True)
    o_TemplateMaps = New FileInfo() {}
    o_TemplateMap = Nothing
    '
    If s_DestinationDir.Length > 0 Then
      Try
        '
        '--------------------------------------------
        '  Open Map Favorites registry key
        '--------------------------------------------
        '
        s_Activity = "opening MindManager's Map Favorites registry key"
        ' Opened writable because subkeys are created and deleted through it; Nothing means the
        ' key is absent and the whole step is skipped.
        o_MapFavoritesKey = Registry.CurrentUser.OpenSubKey( _
                            T_MapFavoritesKeyName, True)
        '
        If o_MapFavoritesKey IsNot Nothing Then
          '
          '---------------------------------------------
          '  Get list of Template Maps
          '---------------------------------------------
          '
          s_Activity = "accessing templates directory in " & _
                       "resources package"
          o_DestinationDir = New DirectoryInfo( _
                             s_DestinationDir)
          '
          s_Activity = "reading list of template maps in " & _
                       "templates directory"
          o_TemplateMaps = o_DestinationDir.GetFiles( _
                           T_FileTypeMapTemplate)
          '
          If b_Installing Then
            '
            '----------------------------------
            '  Installing templates
            '----------------------------------
            '
            s_Activity = "reading subkey names in MindManager's " & _
                         "map favorites key"
            ' Finds the next free number: one more than the highest numeric suffix. For subkeys
            ' "Favorite (003)", "Favorite (010)" and "Other", the result is 11. Names that do not
            ' fit the pattern, or whose middle is not numeric, are ignored.
            s_SubKeys = o_MapFavoritesKey.GetSubKeyNames
            '
            '-------------------------------------------
            '  Find next available favorite index
            '-------------------------------------------
            '
            For Each s_MapFavoriteKeyName In s_SubKeys
              '
              s_MapFavoriteKeyName = s_MapFavoriteKeyName.Trim
              '
              If s_MapFavoriteKeyName.StartsWith(T_MapFavoriteKeyNamePreamble) _
                 And s_MapFavoriteKeyName.EndsWith(T_MapFavoriteKeyNamePostamble) Then
                '
                s_MapFavoriteKeyName = s_MapFavoriteKeyName.Substring( _
                                       T_MapFavoriteKeyNamePreamble.Length, _
                                       s_MapFavoriteKeyName.Length - _
                                       T_MapFavoriteKeyNamePreamble.Length - _
                                       T_MapFavoriteKeyNamePostamble.Length)
                '
                If IsNumeric(s_MapFavoriteKeyName) Then
                  '
                  i_Favorite = CInt(s_MapFavoriteKeyName)
                  '
                  If i_Favorite >= i_NextFavorite Then
                    ' For "Favorite (010)", which is 14 characters long, the Substring above takes
                    ' 14 - 10 - 1 = 3 characters from offset 10, giving "010", which becomes 10.
                    i_NextFavorite = i_Favorite + 1
                  End If
                  '
                End If
              End If
            Next
            '
            p_Log(clsTracePane.enumTraceLevel.trl_Debug, f_Format( _
                  "Next available map favorites key is %1%%2%%3%", _
                  T_MapFavoriteKeyNamePreamble, Format(i_NextFavorite, "000"), _
                  T_MapFavoriteKeyNamePostamble))
            '
            For Each o_TemplateMap In o_TemplateMaps
              '
              '-------------------------------------------------
              '  Ensure each map is in 'Map Favorites' list
              '-------------------------------------------------
              '
              s_MapFavoriteKeyName = f_GetFavoriteKey( _
                                     o_MapFavoritesKey, o_TemplateMap.FullName)
              '
              If s_MapFavoriteKeyName.Length > 0 Then
                ' Reusing a subkey that already points to the map keeps a reinstall from adding a
                ' duplicate favorite.
                p_Log(clsTracePane.enumTraceLevel.trl_Debug, f_Format( _
                      "Existing Favorite Template Map subkey <%1%> points " & _
                      "to <%2%>", s_MapFavoriteKeyName, o_TemplateMap.FullName))
              Else
                '
                '------------------------------
                '  Create new favorite key
                '------------------------------
                '
                s_MapFavoriteKeyName = f_Format("%1%%2%%3%", _
                                                T_MapFavoriteKeyNamePreamble, _
                                                Format(i_NextFavorite, "000"), T_MapFavoriteKeyNamePostamble)
                '
                s_Activity = "creating new key for favorite template map"
                ' CreateSubKey would also open an existing subkey of the same name, so the number
                ' computed above is what keeps new entries apart.
                o_MapFavoriteKey = o_MapFavoritesKey.CreateSubKey( _
                                                   s_MapFavoriteKeyName)
                '
                s_Activity = "writing path value to favorite template " & _
                             "map key"
                o_MapFavoriteKey.SetValue(T_MapFavPathValueName, _
                                          o_TemplateMap.FullName)
                o_MapFavoriteKey.Close()
                '
                p_Log(clsTracePane.enumTraceLevel.trl_Debug, f_Format( _
                      "New Favorite Template Map subkey <%1%> points " & _
                      "to <%2%>", s_MapFavoriteKeyName, o_TemplateMap.FullName))
                '
                i_NextFavorite += 1
                '
              End If
            Next
            '
            o_MapFavoritesKey.Close()
            '
          Else
            '
            '--------------------------------
            '  Uninstalling Templates
            '--------------------------------
            '
            For Each o_TemplateMap In o_TemplateMaps
              '
              '--------------------------------------------------
              '  Ensure each map is not in 'Map Favorites' list
              '--------------------------------------------------
              '
              s_Activity = "reading subkey names from MindManager " & _
                           "favorite map templates key"
              ' The non-empty seed makes the loop body run at least once. The loop then repeats
              ' until no subkey refers to this map, which also clears duplicate entries for the
              ' same path.
              s_MapFavoriteKeyName = "?"
              '
              Do While s_MapFavoriteKeyName.Length > 0
                '
                s_MapFavoriteKeyName = f_GetFavoriteKey( _
                                       o_MapFavoritesKey, o_TemplateMap.FullName)
                '
                If s_MapFavoriteKeyName.Length > 0 Then
                  '
                  '----------------------------------
                  '  Delete favorite template key
                  '----------------------------------
                  '
                  p_Log(clsTracePane.enumTraceLevel.trl_Debug, f_Format( _
                        "Deleting MM8 favorite map template subkey %1%", _
                        s_MapFavoriteKeyName))
                  '
                  s_Activity = "opening favourite template map subkey"
                  o_MapFavoriteKey = o_MapFavoritesKey.OpenSubKey( _
                                                       s_MapFavoriteKeyName, True)
                  '
                  s_Activity = "deleting value from favorite map " & _
                               "template subkey"
                  ' The Path value is removed before the subkey itself; DeleteSubKey throws if the
                  ' subkey still has child subkeys, and that would be reported through the catch
                  ' below.
                  o_MapFavoriteKey.DeleteValue(T_MapFavPathValueName)
                  o_MapFavoriteKey.Close()
                  '
                  s_Activity = "deleting favorite template map subkey"
                  o_MapFavoritesKey.DeleteSubKey(s_MapFavoriteKeyName)
                  '
                End If
              Loop
              '
            Next
            '
            o_MapFavoritesKey.Close()
            '
          End If
        End If
        '
      Catch As_Exception As Exception
        ' s_Activity holds the last step that was started, so the error line names the operation
        ' that failed.
        p_Log(clsTracePane.enumTraceLevel.trl_ERROR, f_Format( _
              "Error while %1%%n%%2%", s_Activity, as_Exception.Message))
        '
        b_Complete = False
      Finally
        '
        If o_MapFavoritesKey IsNot Nothing Then o_MapFavoritesKey.Close()
        ' Runs on both success and failure so that no registry handle stays open after an
        ' exception.
        If o_MapFavoriteKey IsNot Nothing Then o_MapFavoriteKey.Close()
        o_MapFavoritesKey = Nothing
        o_MapFavoriteKey = Nothing
        o_DestinationDir = Nothing
        o_TemplateMaps = Nothing
        o_TemplateMaps = Nothing
        o_TemplateMap = Nothing
        '
      End Try
      '
    End If
    '
    f_PUI_MM8Templates = b_Complete
    '
  End Function
  ''' <summary>
  ''' Opens each subkey read-only and compares its Path value with the given path, ignoring case.
  ''' Returns the name of the first match, or an empty string when none matches. A subkey without a
  ''' Path value reads as an empty string, so it matches only an empty path.
  ''' </summary>
  Private Function f_GetFavoriteKey(ByVal o_MapFavoritesKey As RegistryKey, _
                                    ByVal s_TemplatePath As String) As String
    '----------------------------------------------------------------------
    '  Return name of key referencing the specified path, if any
    '----------------------------------------------------------------------
    Dim s_FavoriteKeyName As String
    Dim o_FavoriteKey As RegistryKey = Nothing
    Dim s_KeyName As String
    Dim s_FavoriteKeyNames() As String
    '
    s_FavoriteKeyName = ""
    '
    s_FavoriteKeyNames = o_MapFavoritesKey.GetSubKeyNames
    '
    For Each s_KeyName In s_FavoriteKeyNames
      '
      o_FavoriteKey = o_MapFavoritesKey.OpenSubKey(s_KeyName, False)
      '
      If String.Compare(o_FavoriteKey.GetValue(T_MapFavPathValueName, _
                        "").ToString, s_TemplatePath, True) = 0 Then
        ' The first match wins; later duplicates are found by calling again after this one is
        ' deleted.
        s_FavoriteKeyName = s_KeyName
        o_FavoriteKey.Close()
        Exit For
      End If
      o_FavoriteKey.Close()
      '
    Next
    o_FavoriteKey = Nothing
    '
    f_GetFavoriteKey = s_FavoriteKeyName
    '
  End Function
  ''' <summary>
  ''' Always returns True, so the template step never stops Install or Uninstall.
  ''' </summary>
  Private Function f_PUI_MM9Templates(ByVal b_Installing As Boolean) As Boolean
    '--------------------------------------------------------------------------
    '  Install or uninstall MM9 Template Maps
    '--------------------------------------------------------------------------
    '
    f_PUI_MM9Templates = True
    '
  End Function
  Friend ReadOnly Property InitialisationLog() As String
    Get
      ' Holds the lines written since the last Install or Uninstall began, since both clear the
      ' builder first.
      InitialisationLog = sb_InitialisationLog.ToString
    End Get
  End Property
  ''' <summary>
  ''' Sends each line to the trace pane with a "PUI: " prefix and also appends it, tagged with the
  ''' trace level name, to the in-memory log behind InitialisationLog.
  ''' </summary>
  Private Sub p_Log(ByVal e_TraceLevel As clsTracePane.enumTraceLevel, _
                    ByVal s_Line As String)
    '--------------------------------------------------------------------------
    '  Log a line in the initialisation log/trace pane
    '--------------------------------------------------------------------------
    p_Trace(e_TraceLevel, f_Format("PUI: %1%", s_Line))
    '
    sb_InitialisationLog.Append(f_Format("%1%: %2%%n%", _
                     e_TraceLevel.ToString, s_Line))
    '
  End Sub
End Class

Imports System.IO
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Partial Module Commons

   Private s_AssemblyPath As String = ""

   Friend Function f_GetWinVersion() As String
      Dim os As System.OperatingSystem = System.Environment.OSVersion
      f_GetWinVersion = os.VersionString
      os = Nothing
   End Function
   ''' <summary>
   ''' Computed once and cached. CodeBase is a URI whose path is escaped (a space becomes %20);
   ''' LocalPath unescapes it and keeps the server of a network share. The result ends with a
   ''' separator, so a file name can be appended directly.
   ''' </summary>
   Friend Function f_GetAssemblyPath() As String
      If s_AssemblyPath.Length = 0 Then
         ' May use Uri as a more robust way to access the location of this assembly in the context of deployment.
         ' Codebase may return a useless location
         Dim u As Uri = New Uri(System.Reflection.Assembly.GetExecutingAssembly.CodeBase())
         s_AssemblyPath = System.IO.Path.GetDirectoryName(u.LocalPath) & Path.DirectorySeparatorChar
         u = Nothing
      End If
      Return s_AssemblyPath
   End Function

   ''' <summary>
   ''' s_Path returns the directory tried last even when nothing is found. as_Path holds only "", so
   ''' only the assembly directory is searched, and each entry added extends the search in order.
   ''' Each miss is traced.
   ''' </summary>
   Friend Function f_FindFile(ByRef s_Path As String, ByVal s_File As String) As Boolean
      Dim s_Shot As String = s_File
      Dim as_Path() As String = {""}
      Dim s_Try As String = ""

      ' try in the assembly path and then in the subsequent directories, if any to be inspected

      f_FindFile = False
      For Each s_Try In as_Path
         s_Path = f_GetAssemblyPath() & s_Try
         f_FindFile = File.Exists(s_Path & s_Shot)
         If f_FindFile Then Exit For
         Utilities.p_Trace(clsTracePane.enumTraceLevel.trl_Debug, f_Format( _
               "Failed to find file <%2%> in <%1%>", s_Path, s_Shot))
      Next
   End Function

   ''' <summary>
   ''' UseShellExecute must be True for Verbs and for opening documents by their association. An
   ''' unknown verb is traced and the default action still runs. Verbs match without regard to case.
   ''' The process is not waited for, and the 250 ms sleep blocks the caller.
   ''' </summary>
   Friend Sub p_ShellExecute(ByVal s_Path As String, ByVal s_File As String, _
         Optional ByVal s_Arguments As String = "", Optional ByVal s_Verb As String = "")

      Dim o_Process As System.Diagnostics.Process = Nothing
      Dim s_Try As String
      Dim s_Verbs As String = ""
      Dim b_Found As Boolean = False

      o_Process = New System.Diagnostics.Process()

      With o_Process
         ' fill in the .StartInfo and toggle UseShellExecute
         .StartInfo.FileName = s_Path & s_File

         ' .UseShellExecute = False triggers a protection violation on XP Pro when shelling docanno
         .StartInfo.UseShellExecute = True
         .StartInfo.RedirectStandardOutput = False

         If s_Arguments.Length > 0 Then .StartInfo.Arguments = s_Arguments

         If s_Verb.Length > 0 Then
            For Each s_Try In .StartInfo.Verbs
               s_Verbs &= s_Try & ", "
               If s_Verb.ToUpper() = s_Try.ToUpper() Then
                  b_Found = True
                  .StartInfo.Verb = s_Try
                  Exit For
               End If
            Next
            If Not b_Found Then
               Utilities.p_Trace(clsTracePane.enumTraceLevel.trl_ERROR, f_Format(
                     "Unknown verb <%1%> in verbs <%2%>" & _
                     "when launching <%3%%4%>", _
                     s_Verb, s_Verbs, s_Path, s_File))
            End If
         End If

         .Start()

         Threading.Thread.Sleep(250) ' + late documentation created by mm9

      End With
      o_Process.Dispose()
      o_Process = Nothing
   End Sub

   ''' <summary>
   ''' With a page, the arguments look like: -mapid 42 "C:\help\x.chm". Quotes are stripped from the
   ''' path because the path is wrapped in quotes, and Trim removes the leading space.
   ''' </summary>
   Friend Sub p_OpenCHM(ByVal s_Path As String, ByVal s_File As String, Optional ByVal s_PageID As String = "")
      Dim o_Process As System.Diagnostics.Process = Nothing
      Dim s_Command As String = ""
      Dim s_NoPage As String = " ""%1%"""
      Dim s_WithPage As String = " -mapid %1%"

      o_Process = New System.Diagnostics.Process()
      With o_Process
         ' fill in the .StartInfo and toggle UseShellExecute
         .StartInfo.FileName = T_ChmApp 'hh.exe, the Microsoft's "HTML Help" viewer
         .StartInfo.UseShellExecute = True
         .StartInfo.RedirectStandardOutput = False

         If s_PageID.Length > 0 Then s_Command &= f_Format(s_WithPage, s_PageID)
         s_Command &= f_Format(s_NoPage, (s_Path & s_File).Replace("""", ""))
         .StartInfo.Arguments = s_Command.Trim() 'having removed the final and/or initial spaces of the root parameter

         .Start()
         Threading.Thread.Sleep(250) ' + late documentation created by mm9
      End With
      o_Process.Dispose()
      o_Process = Nothing
   End Sub

End Module

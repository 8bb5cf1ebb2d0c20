Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Partial Module Commons

   ''' <summary>
   ''' The placeholders are %1% to %9%. Each default is its own placeholder, so an omitted argument
   ''' leaves that placeholder in the text.
   ''' </summary>
   Friend Function f_Format(ByVal s_Message As String, _
         Optional ByVal s_1 As String = "%1%", _
         Optional ByVal s_2 As String = "%2%", _
         Optional ByVal s_3 As String = "%3%", _
         Optional ByVal s_4 As String = "%4%", _
         Optional ByVal s_5 As String = "%5%", _
         Optional ByVal s_6 As String = "%6%", _
         Optional ByVal s_7 As String = "%7%", _
         Optional ByVal s_8 As String = "%8%", _
         Optional ByVal s_9 As String = "%9%") As String

      ' replace place holders
      ' s_Message can contain &1;, &2; . . &9; which have to be replaced

      s_Message = Utilities.f_MessagePlaceholders(s_Message, True, True)

      ' Replacements run in order 1 to 9, so an argument that itself holds a later placeholder is
      ' replaced again. For example, f_Format("%1%", "%2%", "x") gives "x".
      s_Message = s_Message.Replace("%1%", s_1)
      s_Message = s_Message.Replace("%2%", s_2)
      s_Message = s_Message.Replace("%3%", s_3)
      s_Message = s_Message.Replace("%4%", s_4)
      s_Message = s_Message.Replace("%5%", s_5)
      s_Message = s_Message.Replace("%6%", s_6)
      s_Message = s_Message.Replace("%7%", s_7)
      s_Message = s_Message.Replace("%8%", s_8)
      s_Message = s_Message.Replace("%9%", s_9)

      f_Format = s_Message
   End Function

   ''' <summary>
   ''' The separator goes only between items, never before the first. When b_Enable is False the
   ''' text is left as it is. s_Text must not be Nothing, because its Length is read.
   ''' </summary>
   Friend Sub p_Append(ByRef s_Text As String, _
         ByVal s_Separator As String, _
         ByVal s_Suffix As String, _
         Optional ByVal b_Enable As Boolean = True)

      If Not b_Enable Then Exit Sub
      If s_Text.Length = 0 Then
         s_Text &= s_Suffix
      Else
         s_Text &= s_Separator & s_Suffix
      End If
   End Sub

   ''' <summary>
   ''' Same rule as p_Append, but the result is returned and s_Text is not changed.
   ''' </summary>
   Friend Function f_Append(ByVal s_Text As String, _
         ByVal s_Separator As String, _
         ByVal s_Suffix As String) As String

      If s_Text.Length = 0 Then
         Return s_Text & s_Suffix
      Else
         Return s_Text & s_Separator & s_Suffix
      End If
   End Function

   ''' <summary>
   ''' The CRLF goes only between lines, so the first line has no leading break.
   ''' </summary>
   Friend Sub p_AppendLine(ByRef s_Text As String, ByVal s_Suffix As String)
      If s_Text.Length > 0 Then s_Text &= vbCrLf
      s_Text &= s_Suffix
   End Sub

   ''' <summary>
   ''' "mcm_ActiveLegends" gives "ActiveLegends", or "mcm_" when b_Prefix is set. With no underscore
   ''' the name comes back unchanged, or "" for the prefix. With a leading "_", the prefix is "" and
   ''' the rest loses only that underscore.
   ''' </summary>
   Friend Function f_CleanEnumName(ByVal s_EnumName As String, Optional ByVal b_Prefix As Boolean = False) As String
      Dim i As Integer = s_EnumName.IndexOf("_")
      If b_Prefix Then
         If i > 0 Then
            s_EnumName = s_EnumName.Substring(0, i + 1)
         Else
            s_EnumName = ""
         End If
      Else
         If i >= 0 Then
            s_EnumName = s_EnumName.Substring(i + 1)
         End If
      End If

      Return s_EnumName
   End Function

   ' rules:
   ' wrap, PAD, quote to be separated, but to be called as f_Quote(f_Pad(f_Wrap( for most cases
   ' usage:
   ' -- f_Wrap: dialogue text, 30 < col < 50
   ' -- f_Pad: to be used by most cases, to identify the limits without using
   '                 font names and sizes, and unable to cut a width without ugly wraps
   '                 pre and post CRLFs
   ' -- f_Quote: limits several different meanings to make same text more easy and
   '                    unambiguously understood. Can be used mostly for short s_Text, such
   '                    as a method name, etc. Can be combined with a PAD what will produce
   '                    <
   '                    xxxxxxx
   '                    yyy
   '                    zzzzzzzzz
   '                    >
   ' combination f_Quote(f_Pad()) can also be wrapped to ensure not missing a paddless
   ' combination: f_Wrap(f_Quote(f_Pad(text)))
   ' combination: f_Quote(f_Pad(f_Wrap(text)))
   ' so original text can contain CRLFs which will count for padding and wrap
   Friend Function f_Space(ByVal i_Chars As Integer) As String
      ' Zero or a negative count gives "".
      f_Space = ""
      Do While i_Chars > 0
         f_Space &= " "
         i_Chars -= 1
      Loop
   End Function
   ''' <summary>
   ''' Adds three spaces after every CRLF and at the start. TrimEnd then also removes a trailing
   ''' CRLF and any other trailing white space, so "a" &amp; vbCrLf becomes "   a".
   ''' </summary>
   Friend Function f_Indent(ByVal s_Text As String) As String
      ' with 3 chars
      s_Text = s_Text.Replace(vbCrLf, vbCrLf & "   ")
      If s_Text.EndsWith("   ") Then s_Text = s_Text.TrimEnd()
      f_Indent = "   " & s_Text
   End Function
   ''' <summary>
   ''' Lines longer than i_Columns are broken at the last space in the window, and that space is
   ''' dropped. With no space, the line is cut hard at i_Columns. Existing line breaks are kept, and
   ''' no output line is longer than i_Columns.
   ''' </summary>
   Friend Function f_Wrap(ByVal s_Text As String, Optional ByVal i_Columns As Integer = 40) As String
      Dim i_BeginLine As Integer = 0
      Dim i_LineFeed As Integer = 0
      Dim i_Space As Integer = 0
      ' The trailing LF makes sure the last line also ends in a line feed, so IndexOf always finds
      ' an end. It is removed again before returning.
      s_Text = s_Text.Replace(vbCrLf, vbLf) & vbLf

      Do While True
         If i_BeginLine >= s_Text.Length Then Exit Do
         i_LineFeed = s_Text.IndexOf(vbLf, i_BeginLine)
         If i_LineFeed < 0 Then Exit Do
         If (i_LineFeed - i_BeginLine) > i_Columns Then
            ' find next space before i_Columns
            i_Space = s_Text.LastIndexOf(" ", i_BeginLine + i_Columns, i_Columns)

            If i_Space < 0 Then
               i_Space = i_BeginLine + i_Columns
               ' Inserts the LF without removing any character, so the cut line is exactly
               ' i_Columns long.
               s_Text = s_Text.Substring(0, i_Space) & vbLf & s_Text.Substring(i_Space)
            Else
               ' Substring(i_Space + 1) skips the space, so the LF takes its place and the length
               ' stays the same.
               s_Text = s_Text.Substring(0, i_Space) & vbLf & s_Text.Substring(i_Space + 1)
            End If
            i_BeginLine = i_Space + vbLf.Length
         Else
            i_BeginLine = i_LineFeed + vbLf.Length
         End If
      Loop
      ' Drops the LF added at the start.
      s_Text = s_Text.Substring(0, s_Text.Length - vbLf.Length)
      f_Wrap = s_Text.Replace(vbLf, vbCrLf)
   End Function

   ' usage: f_Pad("matching a type to a class method name", , "<") gives
   ' matching a type to a class method name<
   ' adjacent (right to a previous surrounding character) bracket usage: ">" or "<" or "]" or "["
   ' f_Pad("matching a type to a class method name", "<") gives
   ' <matching a type to a class method name
   ' surrounding quotation usage: """"
   ' macro sections of 12 columns
   ' <----------->
   ' >
   ' end of macro sections
   ' macro sections of 14 columns
   ' <------------> <
   ' > >
   ' end of macro sections

   Friend Function f_Pad(ByVal s_Text As String, _
         Optional ByVal s_PadLeft As String = "", _
         Optional ByVal s_PadRight As String = " ") As String

      ' Puts s_PadLeft before every line and s_PadRight after every line. For example, f_Pad("ab"
      ' & vbCrLf & "c", "<", ">") gives "<ab>", CRLF, "<c>". The default right pad is a single
      ' space, not "".
      Return s_PadLeft & s_Text.Replace(vbCrLf, s_PadRight & vbCrLf & s_PadLeft) & s_PadRight
   End Function
   Friend Function f_Quote(ByVal s_Text As String, Optional ByVal s_Omit As String = "") As String
      ' String.Replace throws on an empty old value, so an empty s_Omit skips the call.
      If s_Omit.Length > 0 Then s_Text = s_Text.Replace(s_Omit, "")
      Return "<" & s_Text & ">"
   End Function

   ' read and write helpers
   Friend Function f_OpenOptionsRegKey(Optional ByVal s_Keyname As String = "") As RegistryKey
      If s_Keyname.Length = 0 Then
         ' An empty name falls back to the key name held in the resources.
         s_Keyname = My.Resources.T_OptionsRegKey
      End If
      ' Opened with write access so one helper serves both reads and writes. A missing key is
      ' created, so even reading an option leaves the key under HKCU.
      Dim rk_Options As RegistryKey = Registry.CurrentUser.OpenSubKey(s_Keyname, RegistryKeyPermissionCheck.ReadWriteSubTree)
      If rk_Options Is Nothing Then
         rk_Options = Registry.CurrentUser.CreateSubKey(s_Keyname, RegistryKeyPermissionCheck.ReadWriteSubTree)
      End If
      Return rk_Options
   End Function

   ''' <summary>
   ''' Booleans are stored as DWORD 1 or 0, and any nonzero value reads as True. A missing value
   ''' gives b_Default. Reads have no Try, so a value CInt can't convert raises to the caller.
   ''' </summary>
   Friend Function f_ReadBooleanOption(ByVal s_ValueName As String, ByVal b_Default As Boolean, _
         Optional ByVal s_Keyname As String = "") As Boolean

      Dim b_Value As Boolean = b_Default
      Dim i_Value As Integer
      Dim rk_Options As RegistryKey = f_OpenOptionsRegKey(s_Keyname)
      If Not rk_Options Is Nothing Then
         Try
            i_Value = CInt(rk_Options.GetValue(s_ValueName, IIf(b_Default, 1, 0)))
            b_Value = (Not (i_Value = 0))
         Finally
            rk_Options.Close()
         End Try
         rk_Options = Nothing
      End If
      Return b_Value
   End Function
   Friend Sub p_WriteBooleanOption(ByVal s_ValueName As String, ByVal b_Value As Boolean, _
         Optional ByVal s_Keyname As String = "")

      Dim rk_Options As RegistryKey = Nothing
      Try

         rk_Options = f_OpenOptionsRegKey(s_Keyname)
         rk_Options.SetValue(s_ValueName, IIf(b_Value, 1, 0), RegistryValueKind.DWord)

      Catch ex As System.Exception

         Call Utilities.p_HandleError("While reading HKCU", s_ValueName, ex)

      Finally
         If rk_Options IsNot Nothing Then rk_Options.Close()
      End Try
      rk_Options = Nothing
   End Sub

   ''' <summary>
   ''' The stored value, or the default when the value is missing, is clamped to i_Min..i_Max. With
   ''' 1..10, a stored 25 gives 10. Passing i_Max below i_Min, such as 0 and -1, turns the clamping
   ''' off.
   ''' </summary>
   Friend Function f_ReadIntegerOption(ByVal s_ValueName As String, ByVal i_Min As Integer, _
         ByVal i_Max As Integer, ByVal i_Default As Integer, _
         Optional ByVal s_Keyname As String = "") As Integer

      Dim i_Value As Integer = i_Default
      Dim rk_Options As RegistryKey = f_OpenOptionsRegKey(s_Keyname)
      If Not rk_Options Is Nothing Then
         Try
            i_Value = CInt(rk_Options.GetValue(s_ValueName, i_Default))
            If i_Max >= i_Min Then
               i_Value = CInt(f_ApplyLimits(i_Value, i_Min, i_Max))
            End If
         Finally
            rk_Options.Close()
         End Try
         rk_Options = Nothing
      End If
      Return i_Value
   End Function
   Friend Sub p_WriteIntegerOption(ByVal s_ValueName As String, ByVal i_Value As Integer, _
         Optional ByVal s_Keyname As String = "")

      Dim rk_Options As RegistryKey = Nothing
      Try

         rk_Options = f_OpenOptionsRegKey(s_Keyname)
         rk_Options.SetValue(s_ValueName, i_Value, RegistryValueKind.DWord)

      Catch ex As System.Exception

         Call Utilities.p_HandleError("While writing HKCU", s_ValueName, ex)

      Finally
         If rk_Options IsNot Nothing Then rk_Options.Close()
      End Try
      rk_Options = Nothing
   End Sub

   Friend Function f_ReadStringOption(ByVal s_ValueName As String, _
         ByVal s_Default As String, _
         Optional ByVal s_Keyname As String = "") As String

      Dim s_Value As String = s_Default
      Dim rk_Options As RegistryKey = f_OpenOptionsRegKey(s_Keyname)
      If Not rk_Options Is Nothing Then
         ' CStr turns a DWORD value into its decimal text.
         s_Value = CStr(rk_Options.GetValue(s_ValueName, s_Default))
         rk_Options.Close()
         rk_Options = Nothing
      End If
      Return s_Value
   End Function
   Friend Sub p_WriteStringOption(ByVal s_ValueName As String, ByVal s_Value As String, _
         Optional ByVal s_Keyname As String = "")

      Dim rk_Options As RegistryKey = Nothing
      Try

         rk_Options = f_OpenOptionsRegKey(s_Keyname)
         rk_Options.SetValue(s_ValueName, s_Value, RegistryValueKind.String)

      Catch ex As System.Exception

         Call Utilities.p_HandleError("While writing HKCU", s_ValueName, ex)

      Finally
         If rk_Options IsNot Nothing Then rk_Options.Close()
      End Try
      rk_Options = Nothing
   End Sub

   ''' <summary>
   ''' When k_Min &gt; k_Max the value comes back unchanged instead of raising. For example, (15, 0,
   ''' 10) gives 10.
   ''' </summary>
   Friend Function f_ApplyLimits(ByVal k_Value As Double, ByVal k_Min As Double, ByVal k_Max As Double) As Double
      If k_Min > k_Max Then Return k_Value
      If k_Value < k_Min Then Return k_Min
      If k_Value > k_Max Then Return k_Max
      Return k_Value
   End Function

   Friend Function f_HigherOf(ByVal i_1 As Integer, ByVal i_2 As Integer) As Integer
      Dim i_Ret As Integer = i_1
      If i_1 < i_2 Then i_Ret = i_2
      Return i_Ret
   End Function

   ' encode and scrambling
   ' mix stuff to hide what's stored in registry and make it non obvious to read the keys or
   ' decode the signature xxx... to get what signed it

   ' called to save sig.initial on signing a map
   Friend Function f_Serialise(ByVal s_In As String) As String
      Return f_StringToHex(f_Scramble(s_In, T_Scramble))
   End Function

   ' called to unscramble a sig.initial from a map which may have been signed
   Friend Function f_Unserialise(ByVal s_In As String) As String
      Return f_Scramble(f_StringFromHex(s_In), T_Scramble)
   End Function

   ''' <summary>
   ''' With i_Digits the number is zero padded and only the rightmost digits are kept. So f_Hex(10,
   ''' 2) = "0A", f_Hex(300, 2) = "2C", and f_Hex(-1, 2) = "FF".
   ''' </summary>
   Friend Function f_Hex(ByVal i_Value As Integer, Optional ByVal i_Digits As Integer = 0) As String
      If i_Digits = 0 Then
         f_Hex = Hex(i_Value)
      Else
         f_Hex = Microsoft.VisualBasic.Right(StrDup(i_Digits, "0") & Hex(i_Value), i_Digits)
      End If
      f_Hex = f_Hex.ToUpper()
   End Function

   ''' <summary>
   ''' "AB" gives "4142", or "41-42" with s_Sep "-".
   ''' </summary>
   Friend Function f_StringToHex(ByVal s_In As String, Optional ByVal s_Sep As String = "") As String
      Dim i_Count As Integer
      Dim s_Char As String

      f_StringToHex = ""
      For i_Count = 1 To s_In.Length
         If f_StringToHex.Length > 0 Then f_StringToHex &= s_Sep
         s_Char = s_In.Substring(i_Count - 1, 1)
         f_StringToHex &= f_Hex(Asc(s_Char), 2)
      Next
   End Function
   ''' <summary>
   ''' Reads two digits per character. An odd length or any bad pair gives the fixed text below
   ''' instead of an exception, and the partial result is lost. Input must have no separators.
   ''' </summary>
   Friend Function f_StringFromHex(ByVal s_In As String) As String

      Dim i_Count As Integer

      f_StringFromHex = ""
      Try
         For i_Count = 1 To s_In.Length Step 2
            f_StringFromHex &= Chr(Convert.ToInt16(s_In.Substring(i_Count - 1, 2), 16)).ToString()
         Next
      Catch ex As Exception
         f_StringFromHex = "f_StringFromHex conversion error"
      End Try
   End Function

   Friend Function f_StringIsHex(ByVal s_In As String) As Boolean
      ' Empty input is not hex.
      If s_In.Length = 0 Then Return False

      f_StringIsHex = True
      For Each c_In As Char In s_In
         If Not f_CharIsHex(c_In) Then
            f_StringIsHex = False
            Exit For
         End If
      Next
   End Function

   Friend Function f_CharIsHex(ByVal c_In As Char) As Boolean
      ' case of hex digit - ordering is correct on ASCII: from 0-9, then A-F, then a-f
      Dim i_Asc As Integer = Asc(Char.ToLower(c_In))
      ' 48 to 57 are "0" to "9" and 97 to 102 are "a" to "f". Lower-casing first lets "A" to "F"
      ' pass.
      Return (i_Asc >= 48 And i_Asc <= 57) Or (i_Asc >= 97 And i_Asc <= 102)
   End Function

   ''' <summary>
   ''' Hash = 319 + 29*len + the sum of code*(i + 7*(len - i)). "A" gives 319 + 29 + 65 = 413 =
   ''' "19D". The first CInt(3/2) = 2 digits "19" go through f_PlugBoard, then Hex(3*3) = "9", then
   ''' the reversed rest "D".
   ''' </summary>
   Friend Function f_Hash(ByVal s_Source As String) As String
      Dim i_In As Integer
      Dim i_Char As Integer
      Dim l_Hash As Long = 319
      l_Hash += (s_Source.Length * 29)

      Try
         For i_In = 1 To s_Source.Length
            i_Char = Asc(s_Source.Substring(i_In - 1, 1))
            l_Hash += (i_In * i_Char)
            l_Hash += ((s_Source.Length - i_In) * 7 * i_Char)
         Next
      Catch ex As Exception
      End Try

      Dim s_Hash As String = Hex(l_Hash).ToUpper()
      ' CInt rounds halves to even, so a 5 digit hash splits 2 and 3 and a 7 digit hash splits 4
      ' and 3.
      i_In = Int(CInt(s_Hash.Length / 2))
      Return f_PlugBoard(s_Hash.Substring(0, i_In)) & _
             Hex(s_Hash.Length * 3) & StrReverse(s_Hash.Substring(i_In, s_Hash.Length - i_In))
   End Function

   ' T_Scramble is a fixed constant. pass just becomes some kind of key to unscramble
   Friend Function f_Scramble(ByVal s_In As String, ByVal s_Pass As String) As String
      Dim i_In As Integer = 0
      Dim i_Pass As Integer = 0

      f_Scramble = s_In
      If s_In.Length > 0 And s_Pass.Length > 0 Then
         f_Scramble = ""
         i_Pass = 0
         For i_In = 0 To s_In.Length - 1
            f_Scramble &= Chr(Asc(s_In.Substring(i_In, 1)) Xor Asc(s_Pass.Substring(i_Pass, 1)))
            i_Pass += 1
            If i_Pass > s_Pass.Length - 1 Then i_Pass = 0
         Next
      End If
   End Function

   ''' <summary>
   ''' Each hex digit becomes the T_PlugBoard character at its value, and other characters are kept
   ''' as they are. The whole result is then reversed.
   ''' </summary>
   Friend Function f_PlugBoard(ByVal s_Input As String) As String
      Dim s_Hex As String = ""
      Dim s_Output As String = ""

      s_Input = s_Input.ToUpper()
      For i_In As Integer = 0 To s_Input.Length - 1
         s_Hex = s_Input.Substring(i_In, 1)
         Try
            s_Output &= T_PlugBoard.Substring(Convert.ToInt32(s_Hex, 16), 1)
         Catch ex As Exception
            s_Output &= s_Hex
         End Try
      Next

      Return StrReverse(s_Output)
   End Function

End Module

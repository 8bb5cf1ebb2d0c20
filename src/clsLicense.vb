' Holds one license key: it reads the stored key text, checks its shape and checksum, splits it
' into product, serial, role and expiry date, and turns these into an error bitmask and a status.
' The status is then shown as text, colour or edition name. Setting KeyText or KeyTextRaw is the
' entry point that parses a key through p_LoadKey and writes it back to the option store. Outbound
' values (program product, warning period, serial counter) survive Reset, while key-derived values
' are cleared on each load. Create builds a new key from the current role, expiry and outbound
' values, and SetTrial uses it when no key is stored.
Imports System.Convert
Imports System.Text.RegularExpressions
Friend Class clsLicense

#Region "License key syntax"

    ''' <summary>
    ''' The numeric value of a role is written as the first character of the key's third section and
    ''' read back with Substring(0, 1), so every role must stay a single digit.
    ''' </summary>
    Friend Enum enumKeyRole
        kr_Pretrial = 0 'no longer used
        kr_Trial = 1
        kr_Normal = 2
        kr_Diagnostic = 9
    End Enum

    ''' <summary>
    ''' With this at 0 the lks_FreeExceeded branches in LicenseStatus are not reached, since they
    ''' need N_FreeMarkers &gt; 0.
    ''' </summary>
    Private Const N_FreeMarkers As Integer = 0
    ''' <summary>
    ''' Separates the four key sections; it is also built into KeyRegex and stripped from OpenText,
    ''' so changing it affects all three.
    ''' </summary>
    Private Const T_SectionSep As String = "-"

#End Region

#Region "Properties"

    Private o__RegistryBaseKey As Microsoft.Win32.RegistryKey = Nothing
    ''' <summary>
    ''' Cache for KeyRegex, filled on first read.
    ''' </summary>
    Private s__Regex As String = ""

    Private e__KeyRole As enumKeyRole = enumKeyRole.kr_Normal
    Private s__KeyText As String = "" 'entire key, use KeyText for display
    ''' <summary>
    ''' Parsed from the key; setting it through InboundProduct compares it with i__OutboundProduct
    ''' to raise or clear K_ProductError.
    ''' </summary>
    Private i__InboundProduct As Integer = 0 'not the same as i__OutboundProduct!
    Private i__OutboundProduct As Integer = 0 'not the same as i__InboundProduct!
    ''' <summary>
    ''' Sentinel meaning no expiry; it is only compared by equality, and ExpiryDateAsString maps it
    ''' to and from the text of N_NoProduct.
    ''' </summary>
    Private d__NoExpiryDate As Date = DateSerial(0, 0, 0) 'no need to read the license, if the program does not expire
    Private d__ExpiryDate As Date = DateSerial(0, 0, 0) 'the expiry date of the key
    Private i__ExpiryWarningPeriod As Integer = 0 'days before the expirydate when the warning appears
    Private s__OpenText As String = "" 'freeform, arbitrary syntax, but hopefully easy to remember
    Private i__InboundSerial As Integer = 1 'begin with serial = 1
    ''' <summary>
    ''' Bitmask of the K_ error constants; Reset zeroes it and each load sets flags as parsing finds
    ''' problems.
    ''' </summary>
    Private i__ErrorFlags As Integer = 0 'cumulative flag, never reset
    ''' <summary>
    ''' Computed inside the ExpiryDate setter rather than on read, so it reflects the time of the
    ''' last assignment.
    ''' </summary>
    Private b__ExpiryWarning As Boolean = False 'is the warning shown by the aspect?
    Private s__Checksum As String = ""

#End Region

#Region "Instances"

    'create default object
    Friend Sub New(ByVal i_OutboundProduct As Integer, ByVal i_ExpiryWarningPeriod As Integer)
        ' Reset leaves the outbound fields alone. They must be assigned after it and before the
        ' key is loaded, because parsing compares the key's product with the outbound product and
        ' uses the warning period for the expiry warning.
        Reset()

        'the new outbound values
        i__OutboundProduct = i_OutboundProduct
        i__ExpiryWarningPeriod = i_ExpiryWarningPeriod

        'load the key into temporary variables
        s__KeyText = Commons.f_ReadStringOption(T_LicenseName2, "", "")
        If s__KeyText.Length > 0 Then
            s__KeyText = Commons.f_Unserialise(s__KeyText)
        End If

        'decompose the stored key
        KeyTextRaw = s__KeyText
    End Sub

#End Region

#Region "Inbound"

    'check for old Pro or generate a new trial key
    'return True if a key is created from scratch
    'else return whether no telltale was found, and the current registered key remains untouched
    Friend Function SetTrial( _
        ByVal b_HasTellTale As Boolean, _
        ByVal i_OutboundProduct As Integer, _
        ByVal i_TrialDays As Integer, _
        ByVal i_WarningPeriod As Integer) _
    As Boolean
        ' A trial key is issued only when no key is stored and no telltale exists. With a stored
        ' key and no telltale the function returns True without touching the key, and any telltale
        ' gives False.
        If s__KeyText.Length = 0 AndAlso b_HasTellTale = False Then
            With Me
                'create a new trial key, based on the settings
                .Reset()
                .OutboundProduct = i_OutboundProduct
                .KeyRole = enumKeyRole.kr_Trial
                ' Expiry is now plus the trial days, with the time of day included; after the key
                ' is saved and reloaded, only the date survives via ExpiryDateAsString.
                .ExpiryDate = DateAdd(DateInterval.Day, i_TrialDays, Date.Now)
                ' Set after ExpiryDate because the ExpiryWarningPeriod setter reruns the expiry
                ' logic with the new period.
                .ExpiryWarningPeriod = i_WarningPeriod
                ' Create reads the role, expiry and outbound values set above and advances the
                ' stored serial. Assigning KeyTextRaw then reparses the new key and persists it,
                ' replacing these fields with the parsed ones.
                .KeyTextRaw = .Create()

                Return True
            End With
        Else
            Return Not b_HasTellTale
        End If
    End Function

    'reset all private properties that have an outbound equavalent
    'reset none of the public properties that have an inbound equavalent
    Friend Sub Reset()
        s__KeyText = ""
        e__KeyRole = enumKeyRole.kr_Normal
        i__InboundProduct = 0 'any product will unlock
        d__ExpiryDate = d__NoExpiryDate 'no expiry date will unlock
        s__OpenText = ""
        i__InboundSerial = 1 'any serial will unlock
        i__ErrorFlags = 0
        b__ExpiryWarning = False
        s__Checksum = ""
        ' Also clears the marker count that LicenseStatus remembers between reads.
        i__MarkerCount = -1
    End Sub

    Friend Property KeyText() As String
        Get
            'use raw key if formatting in boxes failed
            Dim e_KeyRole As enumKeyRole = e__KeyRole
            ' With a format error the stored text is shown whatever the role, so the typed text
            ' remains visible.
            If HasFormatError Then
                e_KeyRole = enumKeyRole.kr_Normal
            End If

            'protect against showing non-registration roles
            Select Case e_KeyRole
                ' Trial and pretrial keys display as empty text, so a generated trial key is never
                ' shown as a registration key.
                Case enumKeyRole.kr_Normal, enumKeyRole.kr_Diagnostic
                    Return s__KeyText
                Case Else
                    Return ""
            End Select
        End Get
        Set(ByVal value As String)
            KeyTextRaw = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike KeyText, the getter always returns the stored text; the setter is the path that
    ''' parses and persists a key.
    ''' </summary>
    Friend Property KeyTextRaw() As String
        Get
            Return s__KeyText
        End Get
        Set(ByVal value As String)
            ' Parsing comes first: p_LoadKey resets and refills s__KeyText, which is then
            ' serialised and stored under T_LicenseName2.
            p_LoadKey(value)
            Commons.p_WriteStringOption(T_LicenseName2, _
                Commons.f_Serialise(s__KeyText), "")
        End Set
    End Property

    Friend Property KeyRole() As enumKeyRole
        Get
            Return e__KeyRole
        End Get
        Set(ByVal value As enumKeyRole)
            e__KeyRole = value
        End Set
    End Property

    Friend Property KeyRoleAsString() As String
        Get
            ' Yields a single digit, for example "1" for kr_Trial, which Create places first in
            ' the third section.
            Return CInt(e__KeyRole).ToString
        End Get
        Set(ByVal value As String)
            Select Case value
                Case CInt(enumKeyRole.kr_Pretrial).ToString
                    KeyRole = enumKeyRole.kr_Pretrial
                Case CInt(enumKeyRole.kr_Trial).ToString
                    KeyRole = enumKeyRole.kr_Trial
                Case CInt(enumKeyRole.kr_Diagnostic).ToString
                    KeyRole = enumKeyRole.kr_Diagnostic
                Case Else
                    ' An empty or unknown character lands here, as does "2", the value of
                    ' kr_Normal.
                    KeyRole = enumKeyRole.kr_Normal 'use 'normal' instead of illegal role
            End Select
        End Set
    End Property

    'set and get the product
    Friend Property InboundProduct() As Integer
        Get
            Return i__InboundProduct
        End Get
        Set(ByVal value As Integer)
            i__InboundProduct = value
            ' The flag is recomputed on every set, so the outbound product must already be
            ' assigned; a key for product 3 read by program 5 sets K_ProductError (8).
            p_WriteErrorFlag(K_ProductError, Not (i__InboundProduct = i__OutboundProduct))
        End Set
    End Property

    'set and get the inbound product from a string
    Friend Property InboundProductAsString() As String
        Get
            Return i__InboundProduct.ToString
        End Get
        Set(ByVal value As String)
            Try
                ' CInt takes the decimal text of the \d{1,4} first section. Text that fails
                ' conversion maps to N_NoProduct, which then differs from any outbound product of
                ' 1 or more.
                InboundProduct = CInt(value)
            Catch ex As Exception
                InboundProduct = N_NoProduct
            End Try
        End Set
    End Property

    'set and get the current product version
    Friend Property OutboundProduct() As Integer
        Get
            Return i__OutboundProduct
        End Get
        Set(ByVal value As Integer)
            i__OutboundProduct = value
        End Set
    End Property

    Friend Property OutboundProductAsString() As String
        Get
            Return i__OutboundProduct.ToString
        End Get
        Set(ByVal value As String)
            Try
                OutboundProduct = CInt(value)
            Catch ex As Exception
                OutboundProduct = N_NoProduct
            End Try
        End Set
    End Property

    'the date when the license expires
    Friend ReadOnly Property HasExpiryDate() As Boolean
        Get
            ' Compares against the sentinel, so a date equal to d__NoExpiryDate counts as no
            ' expiry.
            Return Not (d__ExpiryDate = d__NoExpiryDate)
        End Get
    End Property

    Friend Property ExpiryDate() As Date
        Get
            Return d__ExpiryDate
        End Get
        Set(ByVal value As Date)
            d__ExpiryDate = value
            If d__ExpiryDate = d__NoExpiryDate Then
                b__ExpiryWarning = False
                p_WriteErrorFlag(K_ExpiryError, False)
            Else
                ' The key stays valid through its whole expiry day: for an expiry of 7 March at
                ' midnight, now > 8 March 00:00 raises K_ExpiryError from the start of 8 March.
                p_WriteErrorFlag(K_ExpiryError, _
                    Date.Now > DateAdd(DateInterval.Day, 1, d__ExpiryDate))
                ' With a period of 0 or less the warning keeps its previous value, which is False
                ' after Reset.
                If i__ExpiryWarningPeriod > 0 Then
                    ' Example: an expiry of 7 March with a 14-day period gives a warning from 21
                    ' February 00:00 until the key expires.
                    b__ExpiryWarning = (f_ReadErrorFlag(K_ExpiryError) = False And Date.Now > DateAdd( _
                        DateInterval.Day, -1 * i__ExpiryWarningPeriod, d__ExpiryDate))
                End If
            End If
        End Set
    End Property

    Friend Property ExpiryDateAsString() As String
        Get
            ' No expiry yields the text of N_NoProduct, "0", which the setter reads back as no
            ' expiry.
            Dim s_Date As String = N_NoProduct.ToString
            Dim i_Year As Integer = 0
            Dim i_Month As Integer = 0
            Dim i_Day As Integer = 0

            If HasExpiryDate Then
                i_Year = DatePart(DateInterval.Year, d__ExpiryDate)
                i_Month = DatePart(DateInterval.Month, d__ExpiryDate)
                i_Day = DatePart(DateInterval.Day, d__ExpiryDate)
                ' Encodes YYMMDD: 7 March 2025 becomes "250307", keeping only the last two year
                ' digits.
                s_Date = _
                    Right(Format(i_Year, "0#"), 2) & _
                    Format(i_Month, "0#") & _
                    Format(i_Day, "0#")
            End If

            Return s_Date
        End Get
        Set(ByVal value As String)
            Dim d_Date As Date = d__NoExpiryDate

            Try
                ' "0" or "000000" means no expiry; non-numeric or too-short text throws and also
                ' falls back to no expiry.
                If CLng(value) <> 0 Then
                    ' The two-digit year is passed straight to DateSerial, which maps it to a full
                    ' year by its own rules.
                    d_Date = DateSerial( _
                        CInt(value.Substring(0, 2)), _
                        CInt(value.Substring(2, 2)), _
                        CInt(value.Substring(4, 2)))
                End If
            Catch ex As Exception
                d_Date = d__NoExpiryDate
            End Try

            ' Assigning through ExpiryDate recomputes the expiry flag and the warning.
            ExpiryDate = d_Date
        End Set
    End Property

    Friend Property ExpiryWarningPeriod() As Integer
        Get
            Return i__ExpiryWarningPeriod
        End Get
        Set(ByVal value As Integer)
            i__ExpiryWarningPeriod = value
            ' Self-assignment reruns the ExpiryDate setter so the warning uses the new period.
            ExpiryDate = ExpiryDate 'must run expiry logic
        End Set
    End Property

    Friend ReadOnly Property DaysLeft() As Long
        Get
            Dim i_Days As Long = 0 '0=no expiry data
            If HasExpiryDate Then
                ' Counts calendar-day boundaries up to the day after expiry: at 15:00 on 5 March
                ' with an expiry of 7 March, 5 March to 8 March gives 3. Past dates clamp to 0, so
                ' 0 covers both expired keys and no expiry.
                i_Days = DateDiff(DateInterval.Day, Date.Now, DateAdd(DateInterval.Day, 1, ExpiryDate))
                If i_Days < 0 Then i_Days = 0
            End If
            Return i_Days
        End Get
    End Property

    'This property can be called with a single argument, just to set the marker count
    'Each time this property is read, it'll take the argument as the current marker count
    'So if the argument is omitted, it'll always check for just 1 marker at a time.
    Friend ReadOnly Property LicenseStatus(Optional ByVal i_MarkerCount As Integer = -1) As enumLicenseKeyStatus
        Get
            ' A non-negative argument is stored and applies to later reads without one; -1 leaves
            ' the remembered count unchanged.
            If i_MarkerCount >= 0 Then
                i__MarkerCount = i_MarkerCount
            End If
            ' The status stays lks_Invalid when no branch overrides it.
            Dim e_LicenseKeyStatus As enumLicenseKeyStatus = enumLicenseKeyStatus.lks_Invalid

            'error with most significant impact first
            If f_ReadErrorFlag(K_MissingError) Then
                e_LicenseKeyStatus = enumLicenseKeyStatus.lks_Missing
                If N_FreeMarkers > 0 And i__MarkerCount > 0 Then
                    e_LicenseKeyStatus = enumLicenseKeyStatus.lks_FreeExceeded
                End If
            ElseIf HasFormatError Then
                e_LicenseKeyStatus = enumLicenseKeyStatus.lks_Invalid
            ElseIf HasExpiryDate Then
                If f_ReadErrorFlag(K_ExpiryError) Then
                    e_LicenseKeyStatus = enumLicenseKeyStatus.lks_Expired
                    If N_FreeMarkers > 0 And i__MarkerCount > 0 Then
                        e_LicenseKeyStatus = enumLicenseKeyStatus.lks_FreeExceeded
                    End If
                ElseIf HasExpiryWarning Then
                    e_LicenseKeyStatus = enumLicenseKeyStatus.lks_Expiring
                Else
                    e_LicenseKeyStatus = enumLicenseKeyStatus.lks_Unexpired
                End If
            Else
                ' Without an expiry date, any remaining flag such as K_ProductError leaves the
                ' status at lks_Invalid.
                If i__ErrorFlags = 0 Then
                    e_LicenseKeyStatus = enumLicenseKeyStatus.lks_NonExpiring
                End If
            End If

            Return e_LicenseKeyStatus
        End Get
    End Property

    Friend ReadOnly Property EditionAsString() As String
        Get
            Dim s As String
            ' Called without an argument, so the remembered marker count applies.
            Select Case Me.LicenseStatus
                Case enumLicenseKeyStatus.lks_Expiring, _
                     enumLicenseKeyStatus.lks_NonExpiring, _
                     enumLicenseKeyStatus.lks_Unexpired
                    s = My.Resources.T_ProEdition
                Case Else
                    s = My.Resources.T_StandardEdition
            End Select

            Return s
        End Get
    End Property

    Friend ReadOnly Property HasUsableLicense(Optional ByVal i_MarkerCount As Integer = -1) As Boolean
        Get
            Select Case Me.LicenseStatus(i_MarkerCount)
                Case enumLicenseKeyStatus.lks_Missing, enumLicenseKeyStatus.lks_Expired
                    Return False
                Case enumLicenseKeyStatus.lks_Unexpired, enumLicenseKeyStatus.lks_Expiring, enumLicenseKeyStatus.lks_NonExpiring
                    Return True
                Case enumLicenseKeyStatus.lks_Invalid
                    Return False
                Case enumLicenseKeyStatus.lks_FreeExceeded
                    'if there is a no number of markers, then we cannot give a license
                    'we can do a list box however, so just return true if single marker is analysed
                    Return i_MarkerCount = -1
            End Select
        End Get
    End Property

#End Region

#Region "Checks"

    Friend ReadOnly Property HasFormatError() As Boolean
        Get
            ' Or, not OrElse, so all three flags are read; K_ProductError and K_ExpiryError are
            ' not counted as format errors.
            Return f_ReadErrorFlag(K_MissingError) Or _
                    f_ReadErrorFlag(K_RegexError) Or _
                    f_ReadErrorFlag(K_ChecksumError)
        End Get
    End Property

    'write one of the error flags
    Private Sub p_WriteErrorFlag(ByVal i_Flag As Integer, Optional ByVal b_Status As Boolean = True)
        ' The flags are distinct bits, so setting or clearing one never disturbs the others.
        If b_Status Then
            i__ErrorFlags = (i__ErrorFlags Or i_Flag)
        Else
            i__ErrorFlags = (i__ErrorFlags And Not i_Flag)
        End If
    End Sub

    'read one of the error flags
    Private Function f_ReadErrorFlag(ByVal i_Flag As Integer) As Boolean
        ' Tests that every bit of i_Flag is set; with single-bit flags this is a plain membership
        ' test.
        Return ((i__ErrorFlags And i_Flag) = i_Flag)
    End Function

    Friend ReadOnly Property HasExpiryWarning() As Boolean
        Get
            Return b__ExpiryWarning
        End Get
    End Property

#End Region

#Region "Serials"

    Friend Property InboundSerial() As Integer
        Get
            Return i__InboundSerial
        End Get
        Set(ByVal value As Integer)
            i__InboundSerial = value
        End Set
    End Property

    Friend Property InboundSerialAsString() As String
        Get
            Return Commons.f_Hex(InboundSerial, 0).ToUpper
        End Get
        Set(ByVal value As String)
            Try
                ' Parses hex, matching the [0-9A-F]{1,4} second section: "1A" gives 26. A failure
                ' falls back to N_MinSerial.
                InboundSerial = Convert.ToInt32(value, 16)
            Catch ex As Exception
                InboundSerial = N_MinSerial
            End Try
        End Set
    End Property

    Friend Property OutboundSerial() As Integer
        Get
            ' Reads the next serial to issue from the option store, bounded to
            ' N_MinSerial..N_MaxSerial with N_MinSerial as the default.
            Dim i_Result As Integer = Commons.f_ReadIntegerOption(T_SerialisationName, N_MinSerial, N_MaxSerial, N_MinSerial, "")
            Return i_Result
        End Get
        Set(ByVal value As Integer)
            ' Out-of-range values restart at N_MinSerial, so incrementing past 65535 wraps to 1.
            If value < N_MinSerial Or value > N_MaxSerial Then
                value = N_MinSerial
            End If
            Commons.p_WriteIntegerOption(T_SerialisationName, value, "")
        End Set
    End Property

    Friend Property OutboundSerialAsString() As String
        Get
            ' Hex without padding: 255 becomes "FF" and 65535 becomes "FFFF", the longest the
            ' second section allows.
            Return Hex(OutboundSerial).ToUpper
        End Get
        Set(ByVal value As String)
            Try
                OutboundSerial = Convert.ToInt32(value, 16)
            Catch ex As Exception
                OutboundSerial = N_MinSerial
            End Try
        End Set
    End Property

#End Region

#Region "OpenText"

    Friend Property OpenText() As String
        Get
            Return s__OpenText
        End Get
        Set(ByVal value As String)
            'punctuation
            value = value.Replace(" ", "")
            value = value.Replace("@", "")
            value = value.Replace(".", "")
            value = value.Replace("_", "")
            value = value.Replace(T_SectionSep, "")

            ' Separators and punctuation are removed first, so the section separator can never
            ' appear in the text; the result is uppercased and cut to N_MaxOpenText characters.
            s__OpenText = Microsoft.VisualBasic.Left(value.Trim.ToUpper, N_MaxOpenText)
        End Set
    End Property

#End Region

#Region "The key"

    Private ReadOnly Property KeyRegex() As String
        Get
            ' Built once: product as 1-4 decimal digits, serial as 1-4 hex digits, then role plus
            ' date as 2-7 hex digits ("10" without expiry, "1250307" with one), then a hex
            ' checksum.
            If s__Regex.Length = 0 Then
                s__Regex &= "\d{1,4}"
                s__Regex &= T_SectionSep
                s__Regex &= "[0-9A-F]{1,4}"
                s__Regex &= T_SectionSep
                s__Regex &= "[0-9A-F]{2,7}"
                s__Regex &= T_SectionSep
                s__Regex &= "([0-9A-F]+)"
            End If
            Return s__Regex
        End Get
    End Property

    Private Sub p_LoadKey(ByVal s_Text As String)
        Dim as_Sections(0) As String
        as_Sections(0) = ""

        ' Reset clears every key-derived field and flag, so a failed parse never leaves values
        ' from a previous key.
        Reset()
        s__KeyText = s_Text

        ' At most one of these is set per load: K_MissingError for empty text, K_RegexError for a
        ' shape mismatch, or K_ChecksumError for a hash mismatch. Fields are filled only after the
        ' checksum matches.
        If s__KeyText.Length = 0 Then
            p_WriteErrorFlag(K_MissingError)
        ElseIf Regex.IsMatch(s__KeyText, KeyRegex) = False Then
            p_WriteErrorFlag(K_RegexError)
        Else
            Try
                ' A missing fourth section throws when indexed, and the Catch turns that into
                ' K_RegexError.
                as_Sections = s__KeyText.Split(CChar(T_SectionSep))
                s__Checksum = as_Sections(3)
                ' The checksum covers the first three sections joined without separators, exactly
                ' as Create computes it.
                If Commons.f_Hash(as_Sections(0) & as_Sections(1) & as_Sections(2)) <> s__Checksum Then
                    p_WriteErrorFlag(K_ChecksumError)
                Else
                    ' Its setter compares the product with the outbound product already held.
                    InboundProductAsString = as_Sections(0)
                    InboundSerialAsString = as_Sections(1)
                    ' Create applies f_PlugBoard to the role plus date, and the same call runs
                    ' here before the first character is taken as the role and the rest as YYMMDD.
                    as_Sections(2) = Commons.f_PlugBoard(as_Sections(2))
                    KeyRoleAsString = as_Sections(2).Substring(0, 1)
                    ExpiryDateAsString = as_Sections(2).Substring(1)
                End If
            Catch ex As Exception
                p_WriteErrorFlag(K_RegexError)
            End Try
        End If
    End Sub

    'generate a new key using public protperties as output
    Friend Function Create() As String
        ' The sections are the outbound product, the serial about to be used, the role plus YYMMDD
        ' (or "0") passed through f_PlugBoard, and a hash of the first three; p_LoadKey reads them
        ' in the same order.
        Dim a_Sections(3) As String

        a_Sections(0) = OutboundProductAsString
        a_Sections(1) = OutboundSerialAsString
        ' The counter advances after its current value is taken, so the first key uses serial 1
        ' and the next uses 2; at 65535 the setter wraps to 1.
        OutboundSerial = OutboundSerial + 1
        a_Sections(2) = KeyRoleAsString
        a_Sections(2) &= ExpiryDateAsString
        a_Sections(2) = Commons.f_PlugBoard(a_Sections(2))
        a_Sections(3) = Commons.f_Hash(a_Sections(0) & a_Sections(1) & a_Sections(2))

        ' Join puts T_SectionSep between the four sections, giving the shape KeyRegex expects.
        Return Join(a_Sections, T_SectionSep)
    End Function

#End Region

#Region "Dump"

    ''' <summary>
    ''' Remembered by LicenseStatus when it is given a non-negative count and reported by
    ''' LicenseStatusAsString for lks_FreeExceeded; Reset sets it back to -1.
    ''' </summary>
    Private i__MarkerCount As Integer = -1

    ''' <summary>
    ''' Parses hex text and returns 0 for anything Convert.ToInt32 rejects, including empty text.
    ''' </summary>
    Private Function f_ImportInt32(ByVal s_Int32 As String) As Integer
        Try
            Return Convert.ToInt32(s_Int32, 16)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Private Function f_ExportInt32(ByVal i_Int32 As Integer) As String
        Dim s_Result As String = ""
        ' Zero exports as empty text, which f_ImportInt32 reads back as 0.
        If i_Int32 <> 0 Then
            s_Result = Hex(i_Int32).ToUpper
        End If
        Return s_Result
    End Function

    Friend Function Dump(ByVal s_Caption As String, ByVal b_Extended As Boolean) As String
        Dim s_Result As String = ""

        ' Slots that a line does not use are passed as their own placeholders.
        s_Result &= Commons.f_Format("%1%", s_Caption, "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")

        s_Result &= Commons.f_Format("%n%Visible key <%1%>", KeyText, "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
        s_Result &= Commons.f_Format("%n%Raw key <%1%>", KeyTextRaw, "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")

        s_Result &= Commons.f_Format("%n% Key Role: ""%1%"" (%2%)", _
            KeyRoleAsString, CType(KeyRole, clsLicense.enumKeyRole).ToString, "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
        s_Result &= Commons.f_Format("%n% Outbound product: ""%1%"" (%2%)", _
            OutboundProductAsString, OutboundProduct.ToString, "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
        s_Result &= Commons.f_Format("%n% Inbound product: ""%1%"" (%2%)", _
            InboundProductAsString, InboundProduct.ToString, "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")

        s_Result &= Commons.f_Format("%n% Has expiry date: %1%", _
            HasExpiryDate.ToString, "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
        If HasExpiryDate Then
            s_Result &= Commons.f_Format("%n%  Expiry date: ""%1%"" (%2%) (%3% days left)", _
                ExpiryDateAsString, Format(ExpiryDate, "d"), DaysLeft.ToString, "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
        End If
        s_Result &= Commons.f_Format("%n% Expiry warning period: %1% days", ExpiryWarningPeriod.ToString, "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")

        s_Result &= Commons.f_Format("%n% Outbound serial: %1%", OutboundSerial.ToString, "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
        s_Result &= Commons.f_Format("%n% Inbound serial: %1%", InboundSerial.ToString, "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")

        s_Result &= Commons.f_Format("%n% Open text: ""%1%""", OpenText, "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
        s_Result &= Commons.f_Format("%n% Checksum: ""%1%""", s__Checksum, "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")

        s_Result &= Commons.f_Format("%n% Key Missing error: %1%", f_ReadErrorFlag(K_MissingError).ToString, "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
        s_Result &= Commons.f_Format("%n% Key Checksum error: %1%", f_ReadErrorFlag(K_ChecksumError).ToString, "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
        s_Result &= Commons.f_Format("%n% Key Regex error: %1%", f_ReadErrorFlag(K_RegexError).ToString, "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
        s_Result &= Commons.f_Format("%n% Key Format error: %1%", HasFormatError.ToString, "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")

        s_Result &= Commons.f_Format("%n% Product error: %1%", f_ReadErrorFlag(K_ProductError).ToString, "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
        s_Result &= Commons.f_Format("%n% Key Expiry error: %1%", f_ReadErrorFlag(K_ExpiryError).ToString, "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
        s_Result &= Commons.f_Format("%n% Key Expiry warning: %1%", HasExpiryWarning.ToString, "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")

        ' Passing -1 keeps the remembered marker count, so producing the dump does not change
        ' later statuses.
        s_Result &= Commons.f_Format("%n% Has usable license: %1%", HasUsableLicense(-1).ToString, "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
        s_Result &= Commons.f_Format("%n% License status: %1% (%2%)", Me.LicenseStatus(-1).ToString, Me.LicenseStatusAsString(-1), "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")

        s_Result &= Commons.f_Format("%n% Has Purchase warning: %1%", HasPurchaseWarning(-1).ToString, "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")

        Return s_Result
    End Function

#End Region

#Region "Unused"

    Friend ReadOnly Property HasPurchaseWarning(Optional ByVal i_MarkerCount As Integer = -1) As Boolean
        Get
            ' Only lks_Unexpired and lks_NonExpiring return False; every other status returns
            ' True.
            Select Case Me.LicenseStatus(i_MarkerCount)
                Case enumLicenseKeyStatus.lks_Invalid
                    Return True
                Case enumLicenseKeyStatus.lks_Expiring
                    Return True
                Case enumLicenseKeyStatus.lks_FreeExceeded
                    Return True
                Case enumLicenseKeyStatus.lks_Missing, enumLicenseKeyStatus.lks_Expired
                    Return True
                Case enumLicenseKeyStatus.lks_Unexpired, enumLicenseKeyStatus.lks_NonExpiring
                    Return False
            End Select
        End Get
    End Property

#End Region

#Region "Always unused"

    Friend Sub Destroy()
        ' Closes the registry key only when one is held and clears the reference, so a second call
        ' does nothing.
        If o__RegistryBaseKey IsNot Nothing Then
            o__RegistryBaseKey.Close()
            o__RegistryBaseKey = Nothing
        End If
    End Sub

#End Region

    Friend ReadOnly Property LicenseStatusAsString(Optional ByVal i_MarkerCount As Integer = -1) As String
        Get
            Dim s_Text As String = ""
            Select Case Me.LicenseStatus(i_MarkerCount)
                Case enumLicenseKeyStatus.lks_Missing
                    ' Each status picks its own message, and the f_Format call below fills in the
                    ' text.
                    s_Text = Utilities.f_GetMessage(63, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
                Case enumLicenseKeyStatus.lks_Unexpired
                    s_Text = Utilities.f_GetMessage(65, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
                Case enumLicenseKeyStatus.lks_Expiring
                    s_Text = Utilities.f_GetMessage(61, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
                Case enumLicenseKeyStatus.lks_Expired
                    s_Text = Utilities.f_GetMessage(60, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
                Case enumLicenseKeyStatus.lks_NonExpiring
                    s_Text = Utilities.f_GetMessage(64, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
                Case enumLicenseKeyStatus.lks_FreeExceeded
                    ' For lks_FreeExceeded the message receives the free-marker limit and the
                    ' remembered marker count as its first two arguments.
                    s_Text = Utilities.f_GetMessage(66, N_FreeMarkers.ToString, Me.i__MarkerCount.ToString, "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
                Case Else
                    s_Text = Utilities.f_GetMessage(62, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
            End Select

            ' Fills %1% with the expiry date, %2% with the days left and %3% with the raw error
            ' bitmask, whatever the status.
            Return Commons.f_Format(s_Text, _
                Format(Me.ExpiryDate, "d"), _
                Me.DaysLeft.ToString, _
                Me.i__ErrorFlags.ToString, "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
        End Get
    End Property

    Friend ReadOnly Property LicenseStatusAsColor(Optional ByVal i_MarkerCount As Integer = -1) As System.Drawing.Color
        Get
            Dim z_Color As System.Drawing.Color
            ' Yellow is used only for lks_Expiring, PaleGreen for lks_Unexpired and
            ' lks_NonExpiring, and MistyRose for the rest.
            Select Case Me.LicenseStatus(i_MarkerCount)
                Case enumLicenseKeyStatus.lks_Missing
                    z_Color = System.Drawing.Color.MistyRose
                Case enumLicenseKeyStatus.lks_Invalid
                    z_Color = System.Drawing.Color.MistyRose
                Case enumLicenseKeyStatus.lks_Expiring
                    z_Color = System.Drawing.Color.Yellow
                Case enumLicenseKeyStatus.lks_Expired
                    z_Color = System.Drawing.Color.MistyRose
                Case enumLicenseKeyStatus.lks_FreeExceeded
                    z_Color = System.Drawing.Color.MistyRose
                Case enumLicenseKeyStatus.lks_Unexpired, enumLicenseKeyStatus.lks_NonExpiring
                    z_Color = System.Drawing.Color.PaleGreen
            End Select

            Return z_Color
        End Get
    End Property

    ''' <summary>
    ''' lks_Missing is 0 and the rest count up by one, ending at lks_NonExpiring = 6.
    ''' </summary>
    Friend Enum enumLicenseKeyStatus
        lks_Missing = 0
        lks_Invalid
        lks_Unexpired
        lks_Expiring
        lks_Expired
        lks_FreeExceeded
        lks_NonExpiring
    End Enum

#Region " Constants "

    ' N_NoProduct is reserved, always use 1 or more
    Private Const N_NoProduct As Integer = 0

    ' This section must match what the gLicense AddIn adds to the registry
    Private Const T_SerialisationName As String = "Serialisation"
    Private Const T_LicenseName1 As String = "License"
    Private Const T_LicenseName2 As String = "License2"

    ' serials are always >= 1 and <= 65535
    Private Const N_MinSerial As Integer = 1
    ''' <summary>
    ''' 65535 is the largest value that fits the four hex digits KeyRegex allows for the serial
    ''' section.
    ''' </summary>
    Private Const N_MaxSerial As Integer = 65535

    ' In the registration dialog, open text can maximum be 15 characters long
    Private Const N_MaxOpenText As Integer = 15

    ' Consts describing errors
    Private Const K_MissingError As Integer = 1
    ''' <summary>
    ''' Each error is its own bit (1, 2, 4, 8, 16), so several can be held at once in i__ErrorFlags;
    ''' a wrong product alone gives 8, and adding an expiry error gives 24.
    ''' </summary>
    Private Const K_RegexError As Integer = 2
    Private Const K_ChecksumError As Integer = 4
    Private Const K_ProductError As Integer = 8
    Private Const K_ExpiryError As Integer = 16

#End Region

End Class

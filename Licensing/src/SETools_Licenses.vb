Option Explicit On

Imports System.Globalization

''' <summary>
''' Holds the license state for one product version, filled either from a license string
''' (EvaluateLicenseString) or from the machine registry (ReadAllLicenses), and written back by
''' SaveAllLicenses. Per-tool entries live in _Licenses at slot ToolIndex - 1, so tool numbers seen
''' by callers are 1-based.
''' </summary>
Friend Class SETools_Licenses

#Region " Structures, Enums "

    ''' <summary>
    ''' The order of members matters: ReadAllLicenses treats any value up to and including Unknown
    ''' as "no license", and Undefined is the value 0 that Enum.TryParse yields when parsing fails.
    ''' </summary>
    Friend Enum ELicenseForm
        Undefined
        Unknown
        Normal
        Demo
        Subscription
    End Enum

    ''' <summary>
    ''' One licensed tool; LicIndex is the 1-based tool number and the entry sits in _Licenses at
    ''' LicIndex - 1. The start and end dates are 1/1/1800 when the tool key carries no interval.
    ''' </summary>
    Friend Structure TLicense
        Friend LicIndex As Integer
        Friend LicUID As String
        Friend LicName As String
        Friend LicShortName As String
        Friend LicSEVersion As Integer
        Friend LicenseCount As Integer
        Friend LicStartDate As Date
        Friend LicEndDate As Date
    End Structure

#End Region

#Region " Class variables "

    '***************************************************
    'License Infos
    '***************************************************
    Private _Licenses() As TLicense
    Private _ValidLicenses As Boolean
    Private _LicenseErrorText As String = ""
    Private _LicenseToolCount As Integer = 0
    Private _LicenseVersion As Integer = 0
    Private _LicenseFileVersion As Integer = 0
    Private _LicenseForm As ELicenseForm = ELicenseForm.Unknown
    ''' <summary>
    ''' These defaults differ from the 1/1/1800 marker that CompactDateToDate returns, but
    ''' ReadAllLicenses overwrites both with that marker before reading.
    ''' </summary>
    Private _LicenseDatumVon As DateTime = #1/2/1800#
    Private _LicenseDatumBis As DateTime = #1/3/1800#
    ''' <summary>
    ''' Starts at 1, which matches the "1" default that ReadAllLicenses uses for the plain
    ''' LicenseCount registry value, so a missing value still compares equal in CheckLicenseValues.
    ''' </summary>
    Private _LicenseCount As Integer = 1
    '***************************************************
    '***************************************************
    'Registry items
    '***************************************************
    Private Const MACHINE_ROOT As String = "HKEY_LOCAL_MACHINE"

    ''' <summary>
    ''' This path is relative to HKLM\SOFTWARE because DeleteLMRegistryKey opens SOFTWARE itself;
    ''' the other paths in this class spell out "Software\" inline instead.
    ''' </summary>
    Private Const REG_KEY_LIC_BASE As String = "VALRETIA\SE Tools\Version "     'Enter Tool Schluessel
    ''' <summary>
    ''' Followed by the tool number formatted "00", so tool 3 lives under ...\Version n\Lic\03.
    ''' </summary>
    Private Const REG_KEY_LIC As String = "\Lic\"

    ''' <summary>
    ''' Value names under ...\Version n. ToolLicProps holds the license properties passed through
    ''' MOD_Crypt; the remaining values hold the same facts as plain text, which CheckLicenseValues
    ''' compares against them.
    ''' </summary>
    Private Const REG_LIC_PROPS As String = "ToolLicProps"
    Private Const REG_TOOL_COUNT As String = "ToolCount"
    Private Const REG_MODE As String = "LicenseMode"
    Private Const REG_LIC_COUNT As String = "LicenseCount"
    Private Const REG_TEST_START As String = "TestStartDate"
    Private Const REG_TEST_END As String = "TestEndDate"

    ''' <summary>
    ''' Value names inside each per-tool Lic\NN subkey.
    ''' </summary>
    Private Const REG_TOOL_SHORT_NAME As String = "ShortName"
    Private Const REG_TOOL_NAME As String = "Name"
    Private Const REG_TOOL_KEY As String = "Key"

#End Region

#Region "Life and Death"

    Sub New()
        MyBase.New()
        _ValidLicenses = False
    End Sub

#End Region

#Region "Properties"

#Region " Public "

    Public ReadOnly Property ValidLicenses() As Boolean
        Get
            Return _ValidLicenses
        End Get
    End Property

    Public ReadOnly Property LicenseErrorText As String
        Get
            Return _LicenseErrorText
        End Get
    End Property

    Public ReadOnly Property LicenseCount As Integer
        Get
            Return _LicenseCount
        End Get
    End Property

    Public ReadOnly Property LicenseToolCount As Integer
        Get
            Return _LicenseToolCount
        End Get
    End Property

    ''' <summary>
    ''' Equals the highest 1-based tool index that TestLicense1 and SaveLicense accept, because
    ''' slots run from 0 to Length - 1.
    ''' </summary>
    Public ReadOnly Property MaxIndex As Integer
        Get
            Return _Licenses.Length
        End Get
    End Property

    Public ReadOnly Property LicenseVersion As Integer
        Get
            Return _LicenseVersion
        End Get
    End Property

    Public ReadOnly Property LicenseFileVersion As Integer
        Get
            Return _LicenseFileVersion
        End Get
    End Property

    Public ReadOnly Property LicenseForm As ELicenseForm
        Get
            Return _LicenseForm
        End Get
    End Property

    ''' <summary>
    ''' The enum member name, for example "Demo". SaveAllLicenses writes it to LicenseMode, and
    ''' ReadAllLicenses parses it back with Enum.TryParse.
    ''' </summary>
    Public ReadOnly Property LicenseFormName As String
        Get
            Return CType(System.Enum.GetName(GetType(ELicenseForm), _LicenseForm), String)
        End Get
    End Property

#End Region

#Region " Friend "

    ''' <summary>
    ''' The index here is zero-based, unlike the 1-based ToolIndex taken by TestLicense1 and
    ''' SaveLicense.
    ''' </summary>
    Default Friend Overloads ReadOnly Property Licenses(index As Integer) As TLicense
        Get
            Return _Licenses(index)
        End Get
    End Property

    Public ReadOnly Property LicenseValidFrom() As Date
        Get
            Return _LicenseDatumVon
        End Get
    End Property

    Public ReadOnly Property LicenseValidTo() As Date
        Get
            Return _LicenseDatumBis
        End Get
    End Property

#End Region

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Only the Demo and Subscription texts show dates and the remaining days, because only those
    ''' forms have a validity period.
    ''' </summary>
    Public Overrides Function ToString() As String
        If _ValidLicenses Then
            If _LicenseForm = ELicenseForm.Normal Then
                Return String.Format("License for {0}, file version: {1}, Tools Licensed: {2}", _LicenseVersion, _LicenseFileVersion, _LicenseToolCount)
            ElseIf _LicenseForm = ELicenseForm.Demo Then
                Return String.Format("Demo license for {0}, file version: {1}, tools licensed: {2} period from {3} to {4}, {5} days left", _
                                     _LicenseVersion, _LicenseFileVersion, _LicenseToolCount, _LicenseDatumVon.ToString("d"), _LicenseDatumBis.ToString("d"), DaysToLicenseEnd(Now).ToString)
            ElseIf _LicenseForm = ELicenseForm.Subscription Then
                Return String.Format("Subscription license for {0}, file version: {1}, license count: {2}, tools licensed: {3} period from {4} to {5}, {6} days left", _
                                     _LicenseVersion, _LicenseFileVersion, _LicenseCount, _LicenseToolCount, _LicenseDatumVon.ToString("d"), _LicenseDatumBis.ToString("d"), DaysToLicenseEnd(Now).ToString)
            Else
                Return "Unknown license form: " & LicenseErrorText
            End If
        Else
            Return "License error: " & LicenseErrorText
        End If

    End Function

#End Region

#Region "Friend Methods"

    ''' <summary>
    ''' Parses a "#"-separated license string. The first segment is
    ''' "fileVersion:form:field2:field3:uid1:uid2:...", where a uid of "0" means the tool is not
    ''' licensed. Each later segment is "toolNumber:shortName:name", one per non-zero uid, in the
    ''' same order. Returns the number of licensed tools, or 0 on any failure.
    ''' </summary>
    Friend Function EvaluateLicenseString(ByVal InputString As String, ByVal ThisVersion As Integer) As Integer
        Dim LicString() As String
        Dim LicProps() As String
        Dim SplitArray() As String
        Dim ToolNumber As Integer = 0
        Dim ii As Integer
        Dim SplitOK As Boolean

        _ValidLicenses = False
        _LicenseToolCount = 0
        Try
            ' Example: "5:Demo:20240101:20240131:abc:0:def#1:S1:N1#3:S3:N3" gives 7 properties and
            ' 3 tool slots. Slot 0 takes segment 1 (1 = 4 - 3), slot 1 stays empty, and slot 2
            ' takes segment 2 (3 = 6 - 3), so the result is 2.
            LicString = InputString.Split(CChar("#"))
            LicProps = LicString(0).Split(CChar(":"))
            ' The first four properties are header fields, so the remaining count is the number of
            ' tool slots.
            ReDim _Licenses(LicProps.Length - 4 - 1)
            ii = 1
            SplitOK = False

            _LicenseFileVersion = CInt(LicProps(0))
            ' If parsing fails, TryParse stores the default value Undefined. Numeric text such as
            ' "3" also parses, to Demo.
            [Enum].TryParse(LicProps(1), _LicenseForm)
            If (_LicenseForm = ELicenseForm.Demo) Then
                _LicenseDatumVon = CompactDateToDate(LicProps(2))
                _LicenseDatumBis = CompactDateToDate(LicProps(3))
            ElseIf _LicenseForm = ELicenseForm.Subscription Then
                ' Subscription carries a count in field 2 and only an end date. The start date
                ' keeps whatever value it held before.
                Integer.TryParse(LicProps(2), _LicenseCount)
                _LicenseDatumBis = CompactDateToDate(LicProps(3))
            End If

            ' Version 0 is rejected only after the form and dates have already been overwritten
            ' above, so those fields change even on this early return.
            If ThisVersion = 0 Then
                _LicenseVersion = 0
                _LicenseFileVersion = 0
                ToolNumber = 0
                _ValidLicenses = False
                Return ToolNumber
            ElseIf _LicenseFileVersion >= ThisVersion Then
                _LicenseVersion = ThisVersion
            Else
                _LicenseVersion = 0
                ToolNumber = 0
                _ValidLicenses = False
                Return ToolNumber
            End If

            ' ii points at the next tool segment and advances only for non-zero uids, which is why
            ' the segments must follow the order of the uids.
            For ItemIndex As Integer = 4 To LicProps.GetUpperBound(0)
                If LicProps(ItemIndex) <> "0" Then
                    Try
                        SplitArray = LicString(ii).Split(CChar(":"))
                        ' The tool number in the segment must match the slot position. On a
                        ' mismatch the entry is still filled but not counted, and the whole result
                        ' becomes invalid.
                        If ItemIndex - 3 = CInt(SplitArray(0)) Then
                            _Licenses(ItemIndex - 4).LicIndex = CInt(SplitArray(0))
                            _LicenseToolCount += 1
                        Else
                            SplitOK = True
                        End If
                        _Licenses(ItemIndex - 4).LicUID = LicProps(ItemIndex)
                        _Licenses(ItemIndex - 4).LicSEVersion = _LicenseVersion
                        _Licenses(ItemIndex - 4).LicShortName = SplitArray(1)
                        _Licenses(ItemIndex - 4).LicName = SplitArray(2)
                        ii += 1
                    Catch ex As Exception
                        SplitOK = True
                    End Try
                End If
            Next
        Catch ex As Exception
            SplitOK = True
        End Try
        ' SplitOK set to True marks a failure from any of the checks above. Only a clean pass sets
        ' _ValidLicenses.
        If SplitOK Then
            _ValidLicenses = False
            ToolNumber = 0
            Return ToolNumber
        Else
            _ValidLicenses = True
            ToolNumber = LicenseToolCount
            Return ToolNumber
        End If
    End Function

    ''' <summary>
    ''' Checks in a fixed order: a license is loaded, the 1-based index is in range, the slot has a
    ''' uid, the uid matches ToolID ignoring case, and the tool version is not above the licensed
    ''' one. After that, the date rules for the form apply.
    ''' </summary>
    Friend Function TestLicense1(ByVal ToolIndex As Integer, ByVal ToolVersion As Integer, ByVal ToolID As String, ByVal TestDate As Date) As SEAddinToolInfo.ELicenseStatus

        If Not _ValidLicenses Then
            Return SEAddinToolInfo.ELicenseStatus.LicenseNotFound
        ElseIf ToolIndex < 1 Or _Licenses.Length < ToolIndex Then
            Return SEAddinToolInfo.ELicenseStatus.LicenseInvalid
        ElseIf _Licenses(ToolIndex - 1).LicUID Is Nothing Then
            Return SEAddinToolInfo.ELicenseStatus.LicenseInvalid
        ElseIf ToolID.ToLower <> _Licenses(ToolIndex - 1).LicUID.ToLower Then
            Return SEAddinToolInfo.ELicenseStatus.LicenseInvalid
        ElseIf ToolVersion > _Licenses(ToolIndex - 1).LicSEVersion Then
            Return SEAddinToolInfo.ELicenseStatus.LicenseVersionFail
        Else
            If _LicenseForm = SETools_Licenses.ELicenseForm.Demo Then
                Try
                    ' Adding one day makes the end date inclusive: with an end date of 1/31, any
                    ' time up to 1/31 23:59 passes, and 2/1 00:00 fails.
                    If TestDate >= _LicenseDatumVon And TestDate < _LicenseDatumBis.AddDays(1) Then
                        Return SEAddinToolInfo.ELicenseStatus.LicenseOK
                    Else
                        Return SEAddinToolInfo.ELicenseStatus.LicenseDateFail
                    End If
                Catch ex As Exception
                End Try
            ElseIf _LicenseForm = SETools_Licenses.ELicenseForm.Subscription Then
                Try
                    ' Subscription has no start-date check; only the inclusive end date matters.
                    If TestDate < _LicenseDatumBis.AddDays(1) Then
                        Return SEAddinToolInfo.ELicenseStatus.LicenseOK
                    Else
                        Return SEAddinToolInfo.ELicenseStatus.LicenseDateFail
                    End If
                Catch ex As Exception
                End Try
            ElseIf _LicenseForm = SETools_Licenses.ELicenseForm.Normal Then
                Return SEAddinToolInfo.ELicenseStatus.LicenseOK
            End If
        End If
        ' Reached when the form is Undefined or Unknown, or when a date comparison throws.
        Return SEAddinToolInfo.ELicenseStatus.LicenseNotFound
    End Function

    ''' <summary>
    ''' Reads the license from HKLM\Software\...\Version n. It first reads the license properties
    ''' from ToolLicProps (through MOD_Crypt), then the plain LicenseMode, then the tool subkeys
    ''' Lic\01 to Lic\99. Finally CheckLicenseValues compares the two copies. Returns the number of
    ''' tools accepted.
    ''' </summary>
    Friend Function ReadAllLicenses(ByVal ThisVersion As Integer) As Integer
        Dim ii As Integer
        Dim DateToken As Date = #1/1/1800#
        Dim LicEditForm As ELicenseForm = ELicenseForm.Unknown
        Dim RegistryLicCount As Integer = 0
        Dim RegistryTestStart As DateTime = DateToken
        Dim RegistryTestEnd As DateTime = DateToken
        Dim FoundCryptLic As Boolean
        Dim RegKeyVersion As String
        Dim CryptLicProp As String
        Dim LicenseStatus As Integer

        _ValidLicenses = False
        _LicenseVersion = ThisVersion
        _LicenseFileVersion = 0
        _LicenseToolCount = 0
        _LicenseDatumVon = DateToken
        _LicenseDatumBis = DateToken

        If ThisVersion = 0 Then
            Return 0
        End If

        RegKeyVersion = "Software\VALRETIA\SE Tools\Version " & ThisVersion.ToString
        ' Undefined here means "no properties found yet", so if nothing is read the value falls
        ' into the "no licenses" branch below.
        _LicenseForm = ELicenseForm.Undefined
        'First try new method
        FoundCryptLic = False
        Try
            '2022-03-18 Changed from old style mode check to new crypted props
            CryptLicProp = CStr(Microsoft.Win32.Registry.GetValue(MACHINE_ROOT & "\" & RegKeyVersion, REG_LIC_PROPS, ""))
            FoundCryptLic = Not String.IsNullOrEmpty(CryptLicProp)
            If FoundCryptLic Then
                'Interpret the License Properties
                If Not SplitLicenseProps(MOD_Crypt.DecryptText(CryptLicProp), _LicenseForm, _LicenseCount, _LicenseDatumVon, _LicenseDatumBis) Then
                    AddErrorText("Invalid License Properties")
                    _LicenseForm = ELicenseForm.Unknown
                End If
            End If
        Catch ex As Exception
            _LicenseForm = ELicenseForm.Undefined
        End Try
        Try
            Dim LicFormString As String = CStr(Microsoft.Win32.Registry.GetValue(MACHINE_ROOT & "\" & RegKeyVersion, REG_MODE, ""))

            If LicFormString <> "" Then
                ' A value that fails to parse leaves Undefined (0), which is then mapped to
                ' Unknown.
                [Enum].TryParse(LicFormString, LicEditForm)
                If (LicEditForm = 0) Then
                    LicEditForm = ELicenseForm.Unknown
                End If
            End If
        Catch ex As Exception
        End Try
        ' When ToolLicProps exists, the plain mode is used only for the comparison in
        ' CheckLicenseValues.
        If Not FoundCryptLic Then
            _LicenseForm = LicEditForm
        End If

        LicenseStatus = 0
        ' Covers both Undefined and Unknown, given the enum order.
        If _LicenseForm <= ELicenseForm.Unknown Then   'no licenses found in registry!!
            ReDim _Licenses(0)
            _LicenseVersion = 0
            _LicenseCount = 0
            _LicenseDatumVon = DateToken
            _LicenseDatumBis = DateToken
            _LicenseErrorText = "No licenses found"
            Return LicenseStatus
        Else
            Try
                ReDim _Licenses(0)
                ' Both the tool count and the license count are read before _ValidLicenses is set,
                ' so an exception here leaves the license invalid.
                _LicenseToolCount = CInt(Microsoft.Win32.Registry.GetValue(MACHINE_ROOT & "\" & RegKeyVersion, REG_TOOL_COUNT, "0"))
                Integer.TryParse(CStr(Microsoft.Win32.Registry.GetValue(MACHINE_ROOT & "\" & RegKeyVersion, REG_LIC_COUNT, "1")), RegistryLicCount)
                If _LicenseForm <> ELicenseForm.Normal Then
                    ' The plain test dates are always read for comparison, but they become the
                    ' active dates only when there are no encrypted properties.
                    RegistryTestStart = CompactDateToDate(CStr(Microsoft.Win32.Registry.GetValue(MACHINE_ROOT & "\" & RegKeyVersion, REG_TEST_START, "18000101")))
                    RegistryTestEnd = CompactDateToDate(CStr(Microsoft.Win32.Registry.GetValue(MACHINE_ROOT & "\" & RegKeyVersion, REG_TEST_END, "18000101")))
                    If Not FoundCryptLic Then
                        _LicenseDatumVon = RegistryTestStart
                        _LicenseDatumBis = RegistryTestEnd
                    End If
                End If
                _ValidLicenses = True
                ii = 1
                ' Probes subkeys 01 to 99 and skips gaps, because ReadLicense returns False for a
                ' missing key. With ToolCount 3 and keys 01, 02 and 05, the loop stops after 05.
                ' With ToolCount 0 it still runs once.
                Do
                    If ReadLicense(ii) Then
                        ' For Normal, CheckToolDateInterval is not called here because OrElse
                        ' short-circuits. For other forms, a tool whose interval differs from the
                        ' global one invalidates everything. Zeroing the tool count then ends the
                        ' loop at the next check, since 0 >= 0.
                        If LicenseForm = ELicenseForm.Normal OrElse CheckToolDateInterval(_Licenses(ii - 1)) Then
                            LicenseStatus += 1
                        Else
                            _ValidLicenses = False
                            _LicenseCount = 0
                            LicenseStatus = 0
                            _LicenseToolCount = 0
                        End If
                    End If
                    ii += 1
                Loop Until ii > 99 Or LicenseStatus >= LicenseToolCount
            Catch ex As Exception
            End Try
            ' Runs even after an exception in the block above, so a mismatch between the two
            ' copies can still clear _ValidLicenses.
            CheckLicenseValues(FoundCryptLic, LicEditForm, RegistryLicCount, RegistryTestStart, RegistryTestEnd)
            Return LicenseStatus
        End If
    End Function

    ''' <summary>
    ''' Plain values are blanked and the Lic subtree deleted first, so tool subkeys left over from
    ''' an earlier license disappear. The tools and then all properties are written afterwards.
    ''' Version 0 means nothing is loaded and writes nothing.
    ''' </summary>
    Friend Function SaveAllLicenses() As Boolean
        Dim RetVal As Boolean = False
        Dim SubKey As String
        Dim RegistryMachinePath As String

        If _LicenseVersion = 0 Then
            Return RetVal
        Else
            SubKey = "Software\VALRETIA\SE Tools\Version " & CStr(_LicenseVersion)
            RegistryMachinePath = MACHINE_ROOT & "\" & SubKey

            Try
                Microsoft.Win32.Registry.SetValue(RegistryMachinePath, REG_MODE, "")
                Microsoft.Win32.Registry.SetValue(RegistryMachinePath, REG_TOOL_COUNT, "0")
                Microsoft.Win32.Registry.SetValue(RegistryMachinePath, REG_LIC_COUNT, "0")
                ' Goes through DeleteLMRegistryKey, which resolves this relative path under
                ' HKLM\SOFTWARE.
                RetVal = DeleteLMRegistryKey(REG_KEY_LIC_BASE & CStr(_LicenseVersion), "Lic")
                For ii As Integer = 1 To _Licenses.Length
                    ' Empty slots, such as uid "0" entries from EvaluateLicenseString, are
                    ' skipped. Each saved tool keeps its slot number as its subkey name, so gaps
                    ' can remain, and ReadAllLicenses tolerates them.
                    If _Licenses(ii - 1).LicUID <> "" Then
                        RetVal = SaveLicense(ii)
                        If Not RetVal Then Exit For
                    End If
                Next
                ' 2022-03-28 Added license properties to the registry instead of the mode
                Microsoft.Win32.Registry.SetValue(RegistryMachinePath, REG_LIC_PROPS, MOD_Crypt.CryptText(CombineLicenseProps()))
                Microsoft.Win32.Registry.SetValue(RegistryMachinePath, REG_MODE, LicenseFormName)
                Microsoft.Win32.Registry.SetValue(RegistryMachinePath, REG_LIC_COUNT, LicenseCount.ToString)
                Microsoft.Win32.Registry.SetValue(RegistryMachinePath, REG_TOOL_COUNT, LicenseToolCount.ToString)
                Microsoft.Win32.Registry.SetValue(RegistryMachinePath, REG_TEST_START, DateToCompactDate(_LicenseDatumVon))
                Microsoft.Win32.Registry.SetValue(RegistryMachinePath, REG_TEST_END, DateToCompactDate(_LicenseDatumBis))
                RetVal = True
            Catch ex As Exception
                Return False
            End Try

            Return RetVal
        End If

    End Function

    ''' <summary>
    ''' ToolIndex is 1-based. The key combines uid, licensed version, the global dates and the
    ''' license count, so that ReadLicense and CheckToolDateInterval can later compare each tool
    ''' with the global values.
    ''' </summary>
    Friend Function SaveLicense(ByVal ToolIndex As Integer) As Boolean
        Dim SubKey As String
        Dim RegistryMachinePath As String

        If Not _ValidLicenses Or _Licenses(ToolIndex - 1).LicUID = "" Then
            Return False
        Else
            Try
                SubKey = "Software\VALRETIA\SE Tools\Version " & _LicenseVersion.ToString & REG_KEY_LIC & Format(ToolIndex, "00")
                RegistryMachinePath = MACHINE_ROOT & "\" & SubKey
                Microsoft.Win32.Registry.SetValue(RegistryMachinePath, REG_TOOL_SHORT_NAME, _Licenses(ToolIndex - 1).LicShortName)
                Microsoft.Win32.Registry.SetValue(RegistryMachinePath, REG_TOOL_NAME, _Licenses(ToolIndex - 1).LicName)
                Microsoft.Win32.Registry.SetValue(RegistryMachinePath, REG_TOOL_KEY, MOD_Crypt.CryptText(CombineToolKey( _
                            _Licenses(ToolIndex - 1).LicUID, _Licenses(ToolIndex - 1).LicSEVersion, DateToCompactDate(_LicenseDatumVon), DateToCompactDate(_LicenseDatumBis), _LicenseCount)))
                Return True
            Catch ex As Exception
                Return False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Counts the end date itself as a remaining day. With an end date of 1/31, noon on 1/30 gives
    ''' 0 whole days + 1 = 1. Noon on 2/1 gives -1 + 1 = 0. From 2/2 on the result is clamped to 0.
    ''' Normal licenses report a fixed 1000.
    ''' </summary>
    Friend Function DaysToLicenseEnd(ByVal today As Date) As Integer

        If _LicenseForm = ELicenseForm.Normal Then Return 1000

        Dim end_ As Integer = CInt((_LicenseDatumBis - today).Days) + 1

        If end_ < 0 Then
            Return 0
        Else
            Return end_
        End If
    End Function

#End Region

#Region " Private "

    ''' <summary>
    ''' Reads Lic\NN for one 1-based tool number. It returns False without touching the array when
    ''' the Key value is missing. Otherwise it grows _Licenses with ReDim Preserve just enough to
    ''' hold the slot.
    ''' </summary>
    Private Function ReadLicense(ToolIndex As Integer) As Boolean
        Dim Lic As Boolean = False
        Dim SubKey As String
        Dim RegistryMachinePath As String
        Dim Props As String
        Dim ToolUID As String = ""
        Dim ToolVersion As Integer = 0
        Dim ToolStartD As String = ""
        Dim ToolEndD As String = ""
        Dim LicenseCount As Integer

        If _Licenses Is Nothing Then
            'Versuch Leeres Array zu initialisieren mit einem Index
            ReDim _Licenses(0)
        End If
        Try
            SubKey = "Software\VALRETIA\SE Tools\Version " & _LicenseVersion.ToString & REG_KEY_LIC & Format(ToolIndex, "00")
            RegistryMachinePath = MACHINE_ROOT & "\" & SubKey
            Props = CStr(Microsoft.Win32.Registry.GetValue(RegistryMachinePath, REG_TOOL_KEY, ""))
            If String.IsNullOrEmpty(Props) Then Return Lic

            If ToolIndex > _Licenses.Length Then
                ReDim Preserve _Licenses(ToolIndex - 1)
            End If
            ' The return value is ignored. If splitting fails, the fields assigned before the
            ' failing token keep their new values, and the rest keep the defaults set above.
            SplitToolKey(MOD_Crypt.DecryptText(Props), ToolUID, ToolVersion, ToolStartD, ToolEndD, LicenseCount)

            _Licenses(ToolIndex - 1).LicUID = ToolUID
            _Licenses(ToolIndex - 1).LicSEVersion = ToolVersion
            _Licenses(ToolIndex - 1).LicIndex = ToolIndex
            ' A tool key without an interval stores "18000101" or "0", which becomes the 1/1/1800
            ' marker that CheckToolDateInterval expects for Normal licenses.
            _Licenses(ToolIndex - 1).LicStartDate = CompactDateToDate(ToolStartD)
            _Licenses(ToolIndex - 1).LicEndDate = CompactDateToDate(ToolEndD)
            _Licenses(ToolIndex - 1).LicenseCount = LicenseCount
            _Licenses(ToolIndex - 1).LicShortName = CStr(Microsoft.Win32.Registry.GetValue(RegistryMachinePath, REG_TOOL_SHORT_NAME, ""))
            _Licenses(ToolIndex - 1).LicName = CStr(Microsoft.Win32.Registry.GetValue(RegistryMachinePath, REG_TOOL_NAME, ""))

            Lic = True
            Return Lic

        Catch ex As Exception
        End Try

        Return Lic
    End Function

    ''' <summary>
    ''' Produces "form:count:from:to"; String.Join calls ToString on each item, so the form appears
    ''' by name, for example "Demo:1:20240101:20240131".
    ''' </summary>
    Private Function CombineLicenseProps() As String
        If ValidLicenses Then
            Return String.Join(":", LicenseForm, LicenseCount, DateToCompactDate(LicenseValidFrom), DateToCompactDate(LicenseValidTo))
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Reverses CombineLicenseProps. Fewer than four tokens or a non-numeric count throws inside
    ''' the Try, which sets Unknown, records an error and returns False.
    ''' </summary>
    Private Function SplitLicenseProps(
                           LicProps As String,
                           ByRef LicForm As ELicenseForm,
                           ByRef LicCount As Integer,
                           ByRef FromDate As String,
                           ByRef ToDate As String) As Boolean

        Dim TK() As String = LicProps.Split(CChar(":"))

        Try
            [Enum].TryParse(TK(0), LicForm)
            LicCount = CInt(TK(1))
            ' The date goes through CompactDateToDate and CStr, so the caller receives the text
            ' form of a Date rather than the compact yyyyMMdd.
            FromDate = CStr(CompactDateToDate(TK(2)))
            ToDate = CStr(CompactDateToDate(TK(3)))
            Return True
        Catch ex As Exception
            LicForm = ELicenseForm.Unknown
            AddErrorText("License Manipulated!!")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Token order must match SplitToolKey; the license count comes last so that it stays optional
    ''' when read.
    ''' </summary>
    Private Function CombineToolKey(ByVal UID As String, ByVal Version As Integer, ByVal FromDate As String, ByVal ToDate As String, LicenseCount As Integer) As String
        Return UID & ":" & Version.ToString & ":" & FromDate & ":" & ToDate & ":" & LicenseCount.ToString
    End Function

    Private Function SplitToolKey(ByVal Key As String, ByRef UID As String, ByRef Version As Integer, ByRef FromDate As String, ByRef ToDate As String, ByRef LicenseCount As Integer) As Boolean
        Dim TK() As String = Key.Split(CChar(":"))
        Try
            UID = TK(0)
            Version = CInt(TK(1))
            FromDate = TK(2)
            ToDate = TK(3)
            ' Keys holding only four tokens get a license count of 1.
            If TK.Count > 4 Then
                LicenseCount = CInt(TK(4))
            Else
                LicenseCount = 1
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Converts yyyyMMdd to dd.MM.yyyy and parses it with the de-DE culture; "20240315" becomes
    ''' 15.03.2024. "0", text of six characters or fewer, and unparsable text all yield 1/1/1800.
    ''' </summary>
    Private Function CompactDateToDate(ByVal DateIn As String) As Date
        Dim CI As New System.Globalization.CultureInfo("de-DE", True)
        Dim DS As String

        If DateIn = "0" Then
            Return #1/1/1800#
        Else
            If DateIn.Length > 6 Then
                DS = DateIn.Substring(6, 2) & "." & DateIn.Substring(4, 2) & "." & DateIn.Substring(0, 4)
            Else
                DS = "01.01.1800"
            End If
            Try
                'Parse to DateTime
                Return Date.Parse(DS, CI, DateTimeStyles.NoCurrentDateDefault)
            Catch ex As Exception
                Return #1/1/1800#
            End Try
        End If

    End Function

    ''' <summary>
    ''' Produces yyyyMMdd, the inverse of CompactDateToDate; the 1/1/1800 marker becomes "18000101".
    ''' </summary>
    Private Function DateToCompactDate(ByVal DateIn As Date) As String
        Return Format(DateIn, "yyyy") & Format(DateIn, "MM") & Format(DateIn, "dd")
    End Function

    ''' <summary>
    ''' Opens HKLM\SOFTWARE for writing and removes the subtree valueName under subKey. Returns True
    ''' only when subKey exists and the delete succeeds, and closes both handles either way.
    ''' </summary>
    Private Function DeleteLMRegistryKey(ByVal subKey As String, ByVal valueName As String) As Boolean
        Dim RegistrySoftware As Microsoft.Win32.RegistryKey = Nothing
        Dim RegistryKey As Microsoft.Win32.RegistryKey = Nothing
        Dim RetVal As Boolean = False

        Try
            RegistrySoftware = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
            Try
                RegistryKey = RegistrySoftware.OpenSubKey(subKey, True)
                If RegistryKey IsNot Nothing Then
                    RegistryKey.DeleteSubKeyTree(valueName)
                    RetVal = True
                End If
            Catch ex As Exception
                RetVal = False
            End Try
            If RegistryKey IsNot Nothing Then
                RegistryKey.Close()
            End If
            If RegistrySoftware IsNot Nothing Then
                RegistrySoftware.Close()
            End If
        Catch ex As Exception
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Compares the values taken from the encrypted properties with the plain registry values. Only
    ''' the first mismatch, in the order form, count, start and end, is recorded, and dates are
    ''' compared only for non-Normal forms.
    ''' </summary>
    Private Sub CheckLicenseValues(
                   ByVal FoundCryptLic As Boolean,
                   ByVal ClearLicForm As ELicenseForm,
                   ByVal ClearLicCount As Integer,
                   ByVal ClearLicStart As DateTime,
                   ByVal ClearLicEnd As DateTime)
        Dim RegKeyVersion As String

        If _LicenseForm <> ClearLicForm Then
            AddErrorText("License form changed")
            _ValidLicenses = False
        ElseIf _LicenseCount <> ClearLicCount Then
            AddErrorText("License count changed")
            _ValidLicenses = False
        Else
            If _LicenseForm <> ELicenseForm.Normal Then
                If _LicenseDatumVon <> ClearLicStart Then
                    AddErrorText("License start date changed")
                    _ValidLicenses = False
                ElseIf _LicenseDatumBis <> ClearLicEnd Then
                    AddErrorText("License end date changed")
                    _ValidLicenses = False
                ElseIf Not FoundCryptLic And ValidLicenses Then
                    'Update registry properties with right values
                    RegKeyVersion = "Software\VALRETIA\SE Tools\Version " & _LicenseVersion.ToString
                    Try
                        Microsoft.Win32.Registry.SetValue(MACHINE_ROOT & "\" & RegKeyVersion, REG_LIC_PROPS, MOD_Crypt.CryptText(CombineLicenseProps))
                    Catch ex As Exception
                        'No chance (no admin or no machine)
                    End Try
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Joins messages with ", ". Apart from the "No licenses found" assignment in ReadAllLicenses,
    ''' nothing in this class resets the text, so messages from repeated reads accumulate.
    ''' </summary>
    Private Sub AddErrorText(ByVal Err As String)
        If Not String.IsNullOrEmpty(_LicenseErrorText) Then _LicenseErrorText += ", "
        _LicenseErrorText += Err
    End Sub

    ''' <summary>
    ''' Takes a copy of the tool entry. For Normal, a tool with any dates other than 1/1/1800 sets
    ''' the global form to Unknown; that is the only way this check changes state.
    ''' </summary>
    Private Function CheckToolDateInterval(Lic As TLicense) As Boolean
        'a Tool has to have the same interval or no interval (LicForm = normal)
        If _LicenseForm = ELicenseForm.Normal Then
            If (Lic.LicStartDate = #1/1/1800#) And (Lic.LicEndDate = #1/1/1800#) Then
                Return True
            Else
                _LicenseForm = ELicenseForm.Unknown
                Return False
            End If
        ElseIf (Lic.LicStartDate <> _LicenseDatumVon) Or (Lic.LicEndDate <> _LicenseDatumBis) Then
            AddErrorText(String.Format("Tool {0} has different license date interval", Lic.LicShortName))
            Return False
        End If
        Return True

    End Function

#End Region

End Class

Option Strict On
Option Explicit On
Option Infer On


''' <summary>
''' Reads the licence values of one product major version from HKLM once, in the constructor. All
''' properties report the state left by that single read.
''' </summary>
Friend Class LicenseRegistryReader
    Implements ILicenseProviderReader

#Region " Variables and definitions "

    ''' <summary>Provider type for this data store </summary>
    Private _LicenseType As ILicenseProviderReader.ELicenseProviderType
    ''' <summary>Flags whether and what kind of licenses are available</summary>
    Private _LicenseSubType As ILicenseProviderReader.ELicenseType
    ''' <summary>ProductVersion of the licenses</summary>
    Private _LicenseProductVersion As New Version
    ''' <summary>Requested product version for test, must be smaller or equal </summary>
    Private _RequestedProductVersion As New Version
    ''' <summary>Indicates whether ther are valid licenses</summary>
    Private _HasValidLicenses As Boolean
    ''' <summary>Error text when license reading failed</summary>
    Private _LicenseErrorText As String = ""
    ''' <summary>Toal amount of tools licensed</summary>
    Private _LicenseToolsCount As Integer
    ''' <summary>Count of licenses per tool</summary>
    Private _LicenseCount As Integer

    ''' <summary>Collection for tool licenses</summary>
    Private _ToolLicenses As List(Of ToolLicenseInfo)


    ''' <summary>Base Key for local machine</summary>
    Private Const MACHINE_ROOT As String = "HKEY_LOCAL_MACHINE"

    ''' <summary>Part of the registry key name</summary>
    Friend Const REG_KEY_LIC_BASE_VALRETIA As String = "VALRETIA\SE Tools\Version "
    ''' <summary>Part of the registry key name</summary>
    Friend Const REG_KEY_LIC_BASE_VAR As String = "TeldaVio\SE Tools\Version "
    ''' <summary>Part of the registry key name</summary>
    Friend Const REG_KEY_LIC As String = "Lic"

    ''' <summary>License properties</summary>
    Friend Const REG_LIC_PROPS As String = "ToolLicProps"
    ''' <summary>Number of licensed tools</summary>
    Friend Const REG_TOOL_COUNT As String = "ToolCount"
    ''' <summary>License mode</summary>
    Friend Const REG_MODE As String = "LicenseMode"
    ''' <summary>Number of licenses per tool</summary>
    Friend Const REG_LIC_COUNT As String = "LicenseCount"
    ''' <summary>Demo and test license start date</summary>
    Friend Const REG_TEST_START As String = "TestStartDate"
    ''' <summary>Demo and test license end date</summary>
    Friend Const REG_TEST_END As String = "TestEndDate"

    ''' <summary>Short tool name</summary>
    Friend Const REG_TOOL_SHORT_NAME As String = "ShortName"
    ''' <summary>Tool name</summary>
    Friend Const REG_TOOL_NAME As String = "Name"
    ''' <summary>Cypted tool key ValueName Key</summary>
    Friend Const REG_TOOL_KEY As String = "Key"


    ''' <summary>Helper to access local machine registry base</summary>
    Private _RegKeyBase As String

    ''' <summary>Date value without relevance</summary>
    Private Shared ReadOnly _NullDate As Date = New Date(1800, 1, 1)
    ''' <summary>Earliest date of licensed tools</summary>
    Private _LicenseIsValidFrom As Date
    ''' <summary>Latest date of licensed tools</summary>
    Private _LicenseIsValidUntil As Date

#End Region

    ''' <summary>
    ''' Blocks creating a reader without a product version, because the version selects the registry
    ''' key.
    ''' </summary>
    Private Sub New()
    End Sub

#Region " Constructor "

    ''' <summary>
    ''' Reading happens here, so HasValidLicenses, the dates and LicenseInfos are final once
    ''' construction returns.
    ''' </summary>
    Public Sub New(ByVal productVersion As Version)

        _LicenseType = ILicenseProviderReader.ELicenseProviderType.Registry
        _RequestedProductVersion = productVersion

        'get base
        _RegKeyBase = REG_KEY_LIC_BASE_VALRETIA
        ' Major 226 and later read from the second base key. LicenseRegistryWriter uses the same
        ' threshold and strings, so both must change together.
        If productVersion.Major >= 226 Then _RegKeyBase = REG_KEY_LIC_BASE_VAR
        ' Number of Tool sub-keys 
        _LicenseToolsCount = 0
        ' The list must exist before ReadRegistry, which clears it first.
        _ToolLicenses = New List(Of ToolLicenseInfo)
        'Read version info
        _LicenseToolsCount = ReadRegistry(productVersion)

    End Sub
#End Region

#Region " Public properties "

    ''' <summary>Returns the data store type</summary>
    Public ReadOnly Property LicenseProviderType As ILicenseProviderReader.ELicenseProviderType Implements ILicenseProviderReader.LicenseProviderType
        Get
            Return _LicenseType
        End Get
    End Property

    ''' <summary>Indicates the type of licenses found - Read only</summary>
    Public ReadOnly Property LicenseType As ILicenseProviderReader.ELicenseType Implements ILicenseProviderReader.LicenseType
        Get
            Return _LicenseSubType
        End Get
    End Property

    ''' <summary>Gets the version of the licenses</summary>
    Public ReadOnly Property LicenseProductVersion As Version Implements ILicenseProviderReader.LicenseProductVersion
        Get
            Return _LicenseProductVersion
        End Get
    End Property

    ''' <summary>Returns whether there are valid licenses</summary>
    ''' <returns>True when licenses are available, else false</returns>
    Public ReadOnly Property HasValidLicenses As Boolean Implements ILicenseProviderReader.HasValidLicenses
        Get
            Return _HasValidLicenses
        End Get
    End Property

    ''' <summary>Gets an error text for license reading failures</summary>
    Public ReadOnly Property LicenseErrorText As String Implements ILicenseProviderReader.LicenseErrorText
        Get
            Return _LicenseErrorText
        End Get
    End Property

    Public ReadOnly Property LicenseStart As Date Implements ILicenseProviderReader.LicenseStart
        Get
            Return _LicenseIsValidFrom
        End Get
    End Property

    Public ReadOnly Property LicenseEnd As Date Implements ILicenseProviderReader.LicenseEnd
        Get
            Return _LicenseIsValidUntil
        End Get
    End Property

    ''' <summary>Total amount of licensed tools</summary>
    Public ReadOnly Property LicenseToolsCount As Integer Implements ILicenseProviderReader.LicenseToolsCount
        Get
            Return _LicenseToolsCount
        End Get
    End Property

    ''' <summary>Count of licence per tool (1 by default for multiple licenses per user)</summary>
    Public ReadOnly Property LicenseCount As Integer Implements ILicenseProviderReader.LicenseCount
        Get
            Return _LicenseCount
        End Get
    End Property

    ''' <summary>Collection of licenses, once for each tool available</summary>
    Public ReadOnly Property LicenseInfos As List(Of ToolLicenseInfo) Implements ILicenseProviderReader.LicenseInfos
        Get
            Return _ToolLicenses
        End Get
    End Property

    ''' <summary>Names of the licenses</summary>
    Public ReadOnly Property LicenseNames As String() Implements ILicenseProviderReader.LicenseNames
        Get
            ' LicenseInfos can hold Nothing for indexes without a key value, so the
            ' null-conditional gives Nothing at those positions.
            Return (From Lic In _ToolLicenses Select Lic?.LicShortName).ToArray
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Only the major version is compared, against the current time. The short name is not used.
    ''' </summary>
    Friend Function RequestLicense(ByVal toolIndex As Integer, ByVal toolShortName As String, toolUID As String, ByVal version As Version) As ILicenseProvider.ELicenseStatus Implements ILicenseProviderReader.RequestLicense

        Return TestLicense(toolIndex, toolUID, Now, version.Major)

    End Function

    Friend Sub ReturnLicense(ByVal toolUid As String) Implements ILicenseProviderReader.ReturnLicense

    End Sub

    ''' <summary>
    ''' Normal licences have no end date, so a fixed 1000 is returned. The end day counts as valid:
    ''' until 10 March 00:00, today 9 March 15:00 gives 0 whole days + 1 = 1. Past dates give
    ''' negative values, which are clamped to 0.
    ''' </summary>
    Friend Function GetDaysToLicenseEnd(ByVal today As Date) As Integer Implements ILicenseProviderReader.GetDaysToLicenseEnd

        If Me.LicenseType = ILicenseProviderReader.ELicenseType.Normal Then Return 1000

        Dim DaysToLicenseEnd As Integer = (_LicenseIsValidUntil - today).Days + 1
        If DaysToLicenseEnd < 0 Then
            Return 0
        Else
            Return DaysToLicenseEnd
        End If

    End Function

    ''' <summary>Test a license</summary>
    Private Function TestLicense(ByVal toolIndex As Integer, ByVal toolID As String, ByVal testDate As Date, ByVal toolVersion As Integer) As ILicenseProvider.ELicenseStatus

        ' The checks run in this order, so a missing or unreadable licence reports Unknown before
        ' any tool-specific status.
        If Not HasValidLicenses Then Return ILicenseProvider.ELicenseStatus.Unknown

        'tool index out of bounds
        If toolIndex < 1 Or toolIndex > LicenseInfos.Count Then Return ILicenseProvider.ELicenseStatus.Unknown

        'License missing
        If toolIndex > LicenseInfos.Count OrElse LicenseInfos(toolIndex - 1) Is Nothing Then Return ILicenseProvider.ELicenseStatus.NoLicense

        'Wrong guid != UID, also disconnect
        If toolID.ToLower <> LicenseInfos(toolIndex - 1).LicUID.ToLower Then Return ILicenseProvider.ELicenseStatus.LicenseInvalid

        ' expired license
        If toolVersion > LicenseInfos(toolIndex - 1).LicVersion.Major Then
            Return ILicenseProvider.ELicenseStatus.LicenseVersionFail
        End If

        ' Demo is valid from the start date through the whole end day, because the upper bound is
        ' the end date plus one day.
        If LicenseType = ILicenseProviderReader.ELicenseType.Demo Then
            Try
                If testDate >= _LicenseIsValidFrom And
                    testDate < _LicenseIsValidUntil.AddDays(1) Then
                    Return ILicenseProvider.ELicenseStatus.LicenseAvailable
                Else
                    Return ILicenseProvider.ELicenseStatus.LicenseDateFail
                End If
            Catch ex As Exception
            End Try
        ElseIf LicenseType = ILicenseProviderReader.ELicenseType.Subscription Then
            Try
                ' Subscription checks only the end date. The start date is not considered.
                If testDate < _LicenseIsValidUntil.AddDays(1) Then
                    Return ILicenseProvider.ELicenseStatus.LicenseAvailable
                Else
                    Return ILicenseProvider.ELicenseStatus.LicenseDateFail
                End If
            Catch ex As Exception
            End Try
        ElseIf LicenseType = ILicenseProviderReader.ELicenseType.Normal Then
            Return ILicenseProvider.ELicenseStatus.LicenseAvailable
        End If

        'fall through
        Return ILicenseProvider.ELicenseStatus.NoLicense

    End Function

    ''' <summary>Read the tool registry settings</summary>
    Private Function ReadRegistry(ByVal requestedVersion As Version) As Integer

        ' wipe out
        _ToolLicenses.Clear()
        ' Resetting here means an early return leaves no valid licences and null dates.
        _LicenseProductVersion = requestedVersion
        _HasValidLicenses = False
        _LicenseIsValidFrom = _NullDate
        _LicenseIsValidUntil = _NullDate

        ' Major 0 names no registry key, so nothing is read and 0 tools are reported.
        If requestedVersion.Major = 0 Then Return 0

        ' the name of the key must be of the form "Software\Company<:...>\Product\Something"
        Dim RegKeyBase As String = String.Format("Software\{0}{1}", _RegKeyBase, requestedVersion.Major)
        _LicenseSubType = ILicenseProviderReader.ELicenseType.Undefined
        Dim LicenseCrypt As String
        Dim CryptLicFound As Boolean = False
        Dim Default1 As Object = ""
        'crypt license form, count, start, end
        Try
            'STATIC key value:  HKLM - SOFTWARE\<Provider>\<Product>\Forms37 - LicenseProps (Format LicFrom:LicCount:LicBegin:LicUntil)
            LicenseCrypt = CStr(Microsoft.Win32.Registry.GetValue(MACHINE_ROOT & "\" & RegKeyBase, REG_LIC_PROPS, Default1))
            ' GetValue returns Nothing when the key is missing and "" when only the value is
            ' missing. Both count as no encrypted properties.
            CryptLicFound = Not String.IsNullOrEmpty(LicenseCrypt)
            If CryptLicFound Then
                ' SplitLicenseProps writes type, count and both dates straight into the fields
                ' through ByRef.
                If Not SplitLicenseProps(DecryptText(LicenseCrypt), _LicenseSubType, _LicenseCount, _LicenseIsValidFrom, _LicenseIsValidUntil) Then
                    AddErrorText("Invalid License Properties")
                    _LicenseSubType = ILicenseProviderReader.ELicenseType.Unknown
                End If
            End If
        Catch ex As Exception
            ' Any exception while decrypting or splitting leaves the type Undefined, which stops
            ' the read further down.
            _LicenseSubType = ILicenseProviderReader.ELicenseType.Undefined
        End Try

        'clear license form, count, start, end
        'STATIC key value:  HKLM - SOFTWARE\<Provider>\<Product>\Forms37 - LicenseMode (Format LicFrom-LicCount-LicBegin-LicUntil)
        Dim ClearLicType As ILicenseProviderReader.ELicenseType = ILicenseProviderReader.ELicenseType.Unknown
        Dim ClearLicCount As Integer = 0
        Dim ClearLicStart As Date = _NullDate
        Dim ClearLicEnd As Date = _NullDate  'set error dates
        Try
            Dim ClearLicense As String = CStr(Microsoft.Win32.Registry.GetValue(MACHINE_ROOT & "\" & RegKeyBase, REG_MODE, Default1))
            ' VB string equality treats Nothing like "", so a missing key is skipped here as well.
            If Not ClearLicense = "" Then
                System.Enum.TryParse(Of ILicenseProviderReader.ELicenseType)(ClearLicense, ClearLicType)
                ' A failed TryParse leaves the value 0, which is mapped to Unknown so it cannot
                ' match a parsed type.
                If ClearLicType = 0 Then ClearLicType = ILicenseProviderReader.ELicenseType.Unknown
            End If
        Catch ex As Exception
        End Try
        'check only when no crypted licence found
        If Not CryptLicFound Then _LicenseSubType = ClearLicType

        'Check & read License per tool
        Dim ToolLicCount As Integer = 0

        ' Without a usable type, the tool keys are not read and CheckLicenseValues is skipped.
        ' This assignment replaces any error text added above.
        If LicenseType = ILicenseProviderReader.ELicenseType.Undefined OrElse
                LicenseType = ILicenseProviderReader.ELicenseType.Unknown Then
            'Return error codes
            _LicenseProductVersion = New Version
            _LicenseCount = 0
            _LicenseIsValidFrom = _NullDate
            _LicenseIsValidUntil = _NullDate
            _LicenseErrorText = "No licenses found"
            Return ToolLicCount
        End If
        'Read license head data
        Try
            'STATIC key value:  HKLM - SOFTWARE\<Provider>\<Product>\Forms37 - ToolCount (the number of tools licensed Format: #)
            Dim LicTools As Integer =
                CInt(Microsoft.Win32.Registry.GetValue(MACHINE_ROOT & "\" & RegKeyBase, REG_TOOL_COUNT, "0"))
            'STATIC key value:  HKLM - SOFTWARE\<Provider>\<Product>\Forms37 - LicenseCount (number of licenses per user issued Format: # 0 or negative for unlimited number of debug licenses per user)
            Default1 = "1"
            ' A missing value reads as 1. A non-numeric value leaves ClearLicCount at 0.
            Int32.TryParse(CStr(Microsoft.Win32.Registry.GetValue(MACHINE_ROOT & "\" & RegKeyBase, REG_LIC_COUNT, Default1)),
                           ClearLicCount)

            'STATIC key value:  HKLM - SOFTWARE\<Provider>\<Product>\Forms37 - TestStartDate (the Validity start date formated yyyymmdd)
            'STATIC key value:  HKLM - SOFTWARE\<Provider>\<Product>\Forms37 - TestEndDate (the Validity end date formated yyyymmdd)
            If LicenseType <> ILicenseProviderReader.ELicenseType.Normal Then
                'LicenseType is eiher Demo or Subscription
                Default1 = "18000101"
                ' Dates are read only for Demo and Subscription. For Normal the clear dates stay
                ' at the null date.
                ClearLicStart =
                    CompactDateToDate(CStr(Microsoft.Win32.Registry.GetValue(MACHINE_ROOT & "\" & RegKeyBase, REG_TEST_START, Default1)))
                ClearLicEnd =
                    CompactDateToDate(CStr(Microsoft.Win32.Registry.GetValue(MACHINE_ROOT & "\" & RegKeyBase, REG_TEST_END, Default1)))
                'check and handle licence properties twice saved in registry
                If Not CryptLicFound Then
                    ' Without encrypted properties the clear dates become the licence dates, so
                    ' the later comparison cannot fail on dates.
                    _LicenseIsValidFrom = ClearLicStart
                    _LicenseIsValidUntil = ClearLicEnd
                End If
            End If

            ' Set before the tool loop so that a date mismatch or an empty result can withdraw it.
            _HasValidLicenses = True
            'Read from first license index
            Dim lic As Integer = 1
            'fix bad ones
            If LicTools = 0 Then LicTools = 99
            'Read from virtual tool key
            Dim Lic1 As ToolLicenseInfo = Nothing

            ' Indexes 1 to 99 are read until 99 is passed or ToolCount tools are accepted. Empty
            ' indexes add Nothing to the list. Tools whose major is below the product's are
            ' skipped without adding an entry.
            Do
                Lic1 = ReadLicense(lic)
                If Lic1 IsNot Nothing Then
                    'check version in product versions - skip or reject both registies
                    If LicenseProductVersion.Major > Lic1.LicVersion.Major Then
                        lic += 1
                        Continue Do
                    ElseIf LicenseType = ILicenseProviderReader.ELicenseType.Normal OrElse CheckToolDateInterval(Lic1) Then
                        ToolLicCount += 1
                    Else
                        ' One tool whose end date differs withdraws all licences, but the loop
                        ' continues. The zeroed count later also fails the count comparison unless
                        ' the clear count is 0.
                        _LicenseCount = 0
                        _HasValidLicenses = False
                    End If
                End If
                lic += 1 'increment to get to the next virtual index
                _ToolLicenses.Add(Lic1)
            Loop While Not (lic > 99 Or ToolLicCount >= LicTools)

            'fall through - error, license found but not for this version
            If ToolLicCount = 0 Then
                _ToolLicenses.Clear()
                _HasValidLicenses = False
            End If
        Catch
            ' Any exception in the head or tool reading withdraws all licences. The tool count
            ' reached so far is still returned.
            _HasValidLicenses = False
        End Try

        'Check again, if the license values chnaged
        ' security alert is Envokec if registry values are changed after calculation
        CheckLicenseValues(CryptLicFound, ClearLicType, ClearLicCount, ClearLicStart, ClearLicEnd)

        ' This can be greater than 0 while HasValidLicenses is False.
        Return ToolLicCount

    End Function

    ''' <summary>Read the tool specific license information</summary>
    ''' <param name="toolIndex">Index of the tool 1..99, because other reader have constant indexes</param>
    ''' <returns>The license info of the read tool</returns>
    Private Function ReadLicense(ByVal toolIndex As Integer) As ToolLicenseInfo
        Dim Prod As String = ""
        Dim ProdVersion As Integer = 0
        Dim ProdBegin As String = ""
        Dim ProdEnd As String = ""
        Dim ProdLicCount As Integer

        'Default result
        Dim rdr As ToolLicenseInfo = Nothing

        Try
            ' The index is two digits, e.g. 5 → "...\Lic\05". The major comes from
            ' _LicenseProductVersion, which ReadRegistry has set to the requested version.
            Dim RegKey As String = String.Format("Software\{0}{1}\{2}\{3}",
                                  _RegKeyBase,
                                  _LicenseProductVersion.Major,
                                  REG_KEY_LIC,
                                  Format(toolIndex, "00"))
            Dim Key As String
            Dim DefaultStr As Object = ""
            'read license key
            'STATIC key value:  HKLM - SOFTWARE\<Provider>\<Product>\Forms37\Lic01 - Key (Format UID:version:from:to)
            Key = CStr(Microsoft.Win32.Registry.GetValue(MACHINE_ROOT & "\" & RegKey, REG_TOOL_KEY, DefaultStr))
            ' A missing key or Key value gives Nothing, which the caller stores as an empty slot.
            If String.IsNullOrEmpty(Key) Then
                Return rdr
            Else
                'key exists
                rdr = New ToolLicenseInfo

                'read license from the license key
                SplitToolKey(DecryptText(Key), Prod, ProdVersion, ProdBegin, ProdEnd, ProdLicCount)
                'fill license object
                rdr.LicUID = Prod
                rdr.LicVersion = New Version(ProdVersion, 0)
                rdr.LicIndex = toolIndex
                ' "0" dates become the null date.
                rdr.LicStartDate = CompactDateToDate(ProdBegin)
                rdr.LicEndDate = CompactDateToDate(ProdEnd)
                rdr.LicenseCount = ProdLicCount
                'STATIC key value:  HKLM - SOFTWARE\<Provider>\<Product>\Forms37\Lic01 - ShortName (the SEToolsShortName for display)
                rdr.LicShortName = CType(Microsoft.Win32.Registry.GetValue(MACHINE_ROOT & "\" & RegKey, REG_TOOL_SHORT_NAME, DefaultStr), String)
                'STATIC key value:  HKLM - SOFTWARE\<Provider>\<Product>\Forms37\Lic01 - Name (the SEToolsName for display)
                rdr.LicName = CType(Microsoft.Win32.Registry.GetValue(MACHINE_ROOT & "\" & RegKey, REG_TOOL_NAME, DefaultStr), String)
                Return rdr
            End If

        Catch
            ' An exception after the object is created returns it partly filled.
            Return rdr
        End Try

    End Function

    ''' <summary>Adds an error text for license reading failures, separated by a comma</summary>
    ''' <param name="Err">text to append to last error text</param>
    Private Sub AddErrorText(ByVal Err As String)
        If Not String.IsNullOrEmpty(_LicenseErrorText) Then _LicenseErrorText &= ", "
        _LicenseErrorText &= Err
    End Sub

    ''' <summary>
    ''' Expected format "Type:Count:yyyyMMdd:yyyyMMdd". An unknown type name leaves LicForm at 0
    ''' without error text. A missing part or a non-numeric count gives Unknown and count 0.
    ''' </summary>
    Private Function SplitLicenseProps(ByVal LicProps As String, ByRef LicForm As ILicenseProviderReader.ELicenseType, ByRef LicCount As Integer, ByRef FromDate As Date, ByRef ToDate As Date) As Boolean

        Dim Props() As String = LicProps.Split(CChar(":"))
        Try
            System.Enum.TryParse(Of ILicenseProviderReader.ELicenseType)(Props(0), LicForm)
            LicCount = CInt(Props(1))
            FromDate = CompactDateToDate(Props(2))
            ToDate = CompactDateToDate(Props(3))
            Return True
        Catch ex As Exception
            LicForm = ILicenseProviderReader.ELicenseType.Unknown
            LicCount = 0
            AddErrorText("License Manipulated!!")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Format "UID:version:yyyyMMdd:yyyyMMdd" with an optional fifth count part. Four-part keys
    ''' count as 1. A non-numeric count gives 0.
    ''' </summary>
    Private Function SplitToolKey(ByVal Key As String, ByRef UID As String, ByRef Version As Integer, ByRef FromDate As String, ByRef ToDate As String, ByRef LicenseCount As Integer) As Boolean
        Dim keys() As String = Key.Split(CChar(":"))
        Try
            UID = keys(0)
            Version = CInt(keys(1))
            FromDate = keys(2)
            ToDate = keys(3)
            If keys.Count > 4 Then
                Integer.TryParse(keys(4), LicenseCount)
            Else
                LicenseCount = 1
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' "18000101" is rearranged to "01.01.1800" and parsed. "0", input up to six characters, and
    ''' unparsable dates all give the null date.
    ''' </summary>
    Friend Shared Function CompactDateToDate(ByVal DateIn As String) As Date
        If DateIn = "0" Then Return _NullDate
        ' German culture so that the dd.MM.yyyy string parses regardless of the current culture.
        Dim CultureDE As New System.Globalization.CultureInfo("de-DE", True)
        Dim StrDate As String
        If DateIn.Length > 6 Then
            StrDate = DateIn.Substring(6, 2) & "." & DateIn.Substring(4, 2) & "." & DateIn.Substring(0, 4)
        Else
            StrDate = "01.01.1800"
        End If

        Try
            Return Date.Parse(StrDate, CultureDE, Globalization.DateTimeStyles.NoCurrentDateDefault)
        Catch ex As Exception
            Return _NullDate
        End Try
    End Function

    ''' <summary>
    ''' Only the first difference is reported: type, then count, then both dates. Dates are compared
    ''' only for Demo and Subscription.
    ''' </summary>
    Private Sub CheckLicenseValues(ByVal FoundCryptLic As Boolean, _
                                   ByVal ClearLicType As ILicenseProviderReader.ELicenseType, _
                                   ByVal ClearLicCount As Integer, _
                                   ByVal ClearLicStart As Date, _
                                   ByVal ClearLicEnd As Date)
        'inspect changes of clear and crypt values
        If LicenseType <> ClearLicType Then
            'Type changed - set to no license
            AddErrorText("License type changed")
            _HasValidLicenses = False
        ElseIf _LicenseCount <> ClearLicCount Then
            'count changed - reload or manipulated
            AddErrorText("License count changed")
            _HasValidLicenses = False
        ElseIf LicenseType <> ILicenseProviderReader.ELicenseType.Normal Then
            'LicenseType could be Demo ot Subscription
            If _LicenseIsValidFrom <> ClearLicStart Then
                'start date changed - reload or manipulated
                AddErrorText("License start date changed")
                _HasValidLicenses = False
            ElseIf _LicenseIsValidUntil <> ClearLicEnd Then
                'valid until changed - reload or manipulated
                AddErrorText("License end date changed")
                _HasValidLicenses = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' For Normal, only tools with both dates at the null date pass. Otherwise the licence type is
    ''' set to Unknown, which affects all later checks.
    ''' </summary>
    Private Function CheckToolDateInterval(ByVal Lic As ToolLicenseInfo) As Boolean
        'LicenseType is either -Demo or Subscription (no date check for Normal licences)
        If LicenseType = ILicenseProviderReader.ELicenseType.Normal Then
            If Lic.LicStartDate = _NullDate And Lic.LicEndDate = _NullDate Then
                Return True
            Else
                _LicenseSubType = ILicenseProviderReader.ELicenseType.Unknown
                Return False
            End If
        End If

        ' Only the end date must match the licence end. The tool start date is not compared.
        If Lic.LicEndDate <> _LicenseIsValidUntil Then
            ' Tool end date does not fit to the counted, not for this version
            AddErrorText(String.Format("Tool {0} has different license date interval", Lic.LicShortName))
            Return False
        End If

        Return True

    End Function

End Class

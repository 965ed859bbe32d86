Option Strict On
Option Explicit On
Option Infer On


''' <summary>
''' Reads the licences of a licence file (*.lic) once, in the constructor, in the shape of
''' LicenseRegistryReader.
''' The file holds leading ";" comment lines, then one encrypted header line (MOD_Crypt) of the form
''' "FileVersion:Type:D1:D2:UID1:UID2:...", then one clear line "index:ShortName:Name" for each UID
''' that is not "0", where index is the UID's position (1 for UID1). For Demo, D1 and D2 are the start
''' and end dates (yyyyMMdd); for Subscription, D1 is the licence count and D2 the end date; Normal
''' has no dates. The licences are valid only for a file version of at least the requested major.
''' </summary>
Friend Class LicenseFileReader
    Implements ILicenseProviderReader

#Region " Variables and definitions "

    ''' <summary>Flags whether and what kind of licenses are available</summary>
    Private _LicenseSubType As ILicenseProviderReader.ELicenseType
    ''' <summary>ProductVersion of the licenses (the file version once the header is read)</summary>
    Private _LicenseProductVersion As New Version
    ''' <summary>Indicates whether ther are valid licenses</summary>
    Private _HasValidLicenses As Boolean
    ''' <summary>Error text when license reading failed</summary>
    Private _LicenseErrorText As String = ""
    ''' <summary>Toal amount of tools licensed</summary>
    Private _LicenseToolsCount As Integer
    ''' <summary>Count of licenses per tool</summary>
    Private _LicenseCount As Integer

    ''' <summary>Collection for tool licenses, one entry per UID position (Nothing for "0")</summary>
    Private _ToolLicenses As List(Of ToolLicenseInfo)

    ''' <summary>Date value without relevance</summary>
    Private _NullDate As Date = New Date(1800, 1, 1)
    ''' <summary>Start date of the licence</summary>
    Private _LicenseIsValidFrom As Date
    ''' <summary>End date of the licence</summary>
    Private _LicenseIsValidUntil As Date

    ''' <summary>First position of a tool UID in the header</summary>
    Private Const FIRST_UID_POSITION As Integer = 4

#End Region

    ''' <summary>
    ''' Blocks creating a reader without a file and a product version.
    ''' </summary>
    Private Sub New()
    End Sub

#Region " Constructor "

    ''' <summary>
    ''' Reading happens here, so HasValidLicenses, the dates and LicenseInfos are final once
    ''' construction returns.
    ''' </summary>
    Public Sub New(ByVal fileName As String, ByVal productVersion As Version)

        _ToolLicenses = New List(Of ToolLicenseInfo)
        _LicenseToolsCount = ReadLicenseFile(fileName, productVersion)

    End Sub
#End Region

#Region " Public properties "

    Public ReadOnly Property LicenseProviderType As ILicenseProviderReader.ELicenseProviderType Implements ILicenseProviderReader.LicenseProviderType
        Get
            Return ILicenseProviderReader.ELicenseProviderType.File
        End Get
    End Property

    Public ReadOnly Property LicenseType As ILicenseProviderReader.ELicenseType Implements ILicenseProviderReader.LicenseType
        Get
            Return _LicenseSubType
        End Get
    End Property

    Public ReadOnly Property LicenseProductVersion As Version Implements ILicenseProviderReader.LicenseProductVersion
        Get
            Return _LicenseProductVersion
        End Get
    End Property

    Public ReadOnly Property HasValidLicenses As Boolean Implements ILicenseProviderReader.HasValidLicenses
        Get
            Return _HasValidLicenses
        End Get
    End Property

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

    Public ReadOnly Property LicenseToolsCount As Integer Implements ILicenseProviderReader.LicenseToolsCount
        Get
            Return _LicenseToolsCount
        End Get
    End Property

    Public ReadOnly Property LicenseCount As Integer Implements ILicenseProviderReader.LicenseCount
        Get
            Return _LicenseCount
        End Get
    End Property

    Public ReadOnly Property LicenseInfos As List(Of ToolLicenseInfo) Implements ILicenseProviderReader.LicenseInfos
        Get
            Return _ToolLicenses
        End Get
    End Property

    Public ReadOnly Property LicenseNames As String() Implements ILicenseProviderReader.LicenseNames
        Get
            Return (From Lic In _ToolLicenses Select Lic?.LicShortName).ToArray
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Only the major version is compared, against the current time, as in LicenseRegistryReader.
    ''' </summary>
    Friend Function RequestLicense(ByVal toolIndex As Integer, ByVal toolShortName As String, toolUID As String, ByVal version As Version) As ILicenseProvider.ELicenseStatus Implements ILicenseProviderReader.RequestLicense

        Return TestLicense(toolIndex, toolUID, Now, version.Major)

    End Function

    Friend Sub ReturnLicense(ByVal toolUid As String) Implements ILicenseProviderReader.ReturnLicense

    End Sub

    ''' <summary>
    ''' Normal licences have no end date, so a fixed 1000 is returned, as in LicenseRegistryReader.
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

    ''' <summary>Test a license, with the same checks and order as LicenseRegistryReader</summary>
    Private Function TestLicense(ByVal toolIndex As Integer, ByVal toolID As String, ByVal testDate As Date, ByVal toolVersion As Integer) As ILicenseProvider.ELicenseStatus

        If Not HasValidLicenses Then Return ILicenseProvider.ELicenseStatus.Unknown

        'tool index out of bounds
        If toolIndex < 1 Or toolIndex > LicenseInfos.Count Then Return ILicenseProvider.ELicenseStatus.Unknown

        'License missing
        If LicenseInfos(toolIndex - 1) Is Nothing Then Return ILicenseProvider.ELicenseStatus.NoLicense

        'Wrong guid != UID
        If toolID.ToLower <> LicenseInfos(toolIndex - 1).LicUID.ToLower Then Return ILicenseProvider.ELicenseStatus.LicenseInvalid

        ' expired license
        If toolVersion > LicenseInfos(toolIndex - 1).LicVersion.Major Then
            Return ILicenseProvider.ELicenseStatus.LicenseVersionFail
        End If

        If LicenseType = ILicenseProviderReader.ELicenseType.Demo Then
            If testDate >= _LicenseIsValidFrom And testDate < _LicenseIsValidUntil.AddDays(1) Then
                Return ILicenseProvider.ELicenseStatus.LicenseAvailable
            Else
                Return ILicenseProvider.ELicenseStatus.LicenseDateFail
            End If
        ElseIf LicenseType = ILicenseProviderReader.ELicenseType.Subscription Then
            If testDate < _LicenseIsValidUntil.AddDays(1) Then
                Return ILicenseProvider.ELicenseStatus.LicenseAvailable
            Else
                Return ILicenseProvider.ELicenseStatus.LicenseDateFail
            End If
        ElseIf LicenseType = ILicenseProviderReader.ELicenseType.Normal Then
            Return ILicenseProvider.ELicenseStatus.LicenseAvailable
        End If

        'fall through
        Return ILicenseProvider.ELicenseStatus.NoLicense

    End Function

    ''' <summary>
    ''' Reads and evaluates the file. Returns the number of licensed tools, 0 when the file holds no
    ''' valid licences (HasValidLicenses False, LicenseCount 0 and LicenseErrorText set).
    ''' </summary>
    Private Function ReadLicenseFile(ByVal fileName As String, ByVal requestedVersion As Version) As Integer
        Dim HeaderLine As String = Nothing
        Dim ToolLines As New List(Of String)
        Dim ToolCount As Integer = 0

        _ToolLicenses.Clear()
        ' The requested version stands until the header names the file version.
        _LicenseProductVersion = requestedVersion
        _LicenseSubType = ILicenseProviderReader.ELicenseType.Undefined
        _HasValidLicenses = False
        _LicenseCount = 0
        _LicenseIsValidFrom = _NullDate
        _LicenseIsValidUntil = _NullDate

        ' read first line (version header) after the comments, then the clear tool lines
        Try
            For Each Line As String In IO.File.ReadAllLines(fileName)
                If HeaderLine Is Nothing Then
                    If Not Line.StartsWith(";") Then HeaderLine = Line
                ElseIf Line.Trim <> "" Then
                    ToolLines.Add(Line.Trim)
                End If
            Next
        Catch ex As Exception
            AddErrorText(ex.Message)
            Return 0
        End Try
        If String.IsNullOrEmpty(HeaderLine) Then
            AddErrorText("No licenses found")
            Return 0
        End If

        Dim LicProps() As String = DecryptText(HeaderLine.Trim).Split(CChar(":"))
        Dim FileVersion As Integer
        Dim LicForm As ILicenseProviderReader.ELicenseType
        Try
            FileVersion = CInt(LicProps(0))
            System.Enum.TryParse(Of ILicenseProviderReader.ELicenseType)(LicProps(1), LicForm)
            Select Case LicForm
                Case ILicenseProviderReader.ELicenseType.Demo
                    _LicenseCount = 1
                    _LicenseIsValidFrom = LicenseRegistryReader.CompactDateToDate(LicProps(2))
                    _LicenseIsValidUntil = LicenseRegistryReader.CompactDateToDate(LicProps(3))
                Case ILicenseProviderReader.ELicenseType.Subscription
                    Integer.TryParse(LicProps(2), _LicenseCount)
                    _LicenseIsValidUntil = LicenseRegistryReader.CompactDateToDate(LicProps(3))
                Case ILicenseProviderReader.ELicenseType.Normal
                    _LicenseCount = 1
                Case Else
                    Throw New FormatException("License type")
            End Select
            If LicProps.Length <= FIRST_UID_POSITION Then Throw New FormatException("No tools")
        Catch ex As Exception
            _LicenseCount = 0
            _LicenseIsValidFrom = _NullDate
            _LicenseIsValidUntil = _NullDate
            AddErrorText("Invalid License Properties")
            Return 0
        End Try
        _LicenseSubType = LicForm
        _LicenseProductVersion = New Version(FileVersion, 0)

        ' the file version must cover the requested version
        If requestedVersion.Major = 0 OrElse FileVersion < requestedVersion.Major Then
            _LicenseCount = 0
            AddErrorText(String.Format("License only valid up to version {0}", FileVersion))
            Return 0
        End If

        ' one licence per UID that is not "0"; its clear line must carry the UID position
        Dim LineIndex As Integer = 0
        For ItemIndex As Integer = FIRST_UID_POSITION To LicProps.GetUpperBound(0)
            Dim Lic As ToolLicenseInfo = Nothing
            If LicProps(ItemIndex) <> "0" Then
                Dim ToolIndex As Integer = ItemIndex - FIRST_UID_POSITION + 1
                Dim SplitArray() As String = Nothing
                Dim LineToolIndex As Integer
                If LineIndex < ToolLines.Count Then SplitArray = ToolLines(LineIndex).Split(CChar(":"))
                If SplitArray Is Nothing OrElse SplitArray.Length < 3 OrElse
                        Not Integer.TryParse(SplitArray(0), LineToolIndex) OrElse LineToolIndex <> ToolIndex Then
                    _ToolLicenses.Clear()
                    _LicenseCount = 0
                    AddErrorText(String.Format("Invalid license line for tool {0}", ToolIndex))
                    Return 0
                End If
                Lic = New ToolLicenseInfo
                Lic.LicIndex = ToolIndex
                Lic.LicUID = LicProps(ItemIndex)
                Lic.LicVersion = New Version(requestedVersion.Major, 0)
                Lic.LicShortName = SplitArray(1)
                Lic.LicName = SplitArray(2)
                Lic.LicenseCount = _LicenseCount
                ' the dates the registry reader compares after a save
                Lic.LicStartDate = _LicenseIsValidFrom
                Lic.LicEndDate = _LicenseIsValidUntil
                ToolCount += 1
                LineIndex += 1
            End If
            _ToolLicenses.Add(Lic)
        Next

        If ToolCount = 0 Then
            _ToolLicenses.Clear()
            _LicenseCount = 0
            AddErrorText("No licenses found")
            Return 0
        End If

        _HasValidLicenses = True
        Return ToolCount

    End Function

    ''' <summary>Adds an error text for license reading failures, separated by a comma</summary>
    Private Sub AddErrorText(ByVal Err As String)
        If Not String.IsNullOrEmpty(_LicenseErrorText) Then _LicenseErrorText &= ", "
        _LicenseErrorText &= Err
    End Sub

End Class

''' <summary>
''' Defines an interface to access a license.
''' </summary>
Friend Interface ILicenseProviderReader
    ReadOnly Property LicenseProviderType() As ELicenseProviderType
    ReadOnly Property LicenseType() As ELicenseType
    ReadOnly Property LicenseProductVersion() As Version

    ReadOnly Property HasValidLicenses() As Boolean
    ReadOnly Property LicenseErrorText() As String
    ReadOnly Property LicenseStart() As Date
    ReadOnly Property LicenseEnd() As Date
    ReadOnly Property LicenseInfos() As List(Of ToolLicenseInfo)
    ReadOnly Property LicenseNames() As String()

    ReadOnly Property LicenseToolsCount() As Integer
    ReadOnly Property LicenseCount() As Integer

    ''' <summary>
    ''' The caller supplies the reference date, so the day count depends on the date passed in.
    ''' </summary>
    Function GetDaysToLicenseEnd(today As Date) As Integer

    ''' <summary>
    ''' These values differ from the writer's enum of the same name (Registry is 2 here but 3
    ''' there), so map between them by name, not by number.
    ''' </summary>
    Enum ELicenseProviderType
        Undefined = 0
        File
        Registry
        LicenseServer
    End Enum

    ''' <summary>
    ''' Unknown = 1 shifts Normal to 2, unlike the writer's enum, which has Normal = 1 and adds
    ''' Nodelocked.
    ''' </summary>
    Enum ELicenseType
        Undefined = 0
        Unknown
        Normal
        Demo
        Subscription
    End Enum

    ''' <summary>
    ''' Mirrors ILicenseProvider.RequestLicense and returns that interface's status enum.
    ''' </summary>
    Function RequestLicense(ByVal toolIndex As Integer,
                                   ByVal toolShortName As String,
                                   ByVal ToolUID As String,
                                   ByVal version As System.Version) As ILicenseProvider.ELicenseStatus

    Sub ReturnLicense(ByVal toolUid As String)

End Interface

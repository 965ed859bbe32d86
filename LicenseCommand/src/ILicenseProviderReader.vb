Friend Interface ILicenseProviderReader

    ''' <summary>
    ''' A field of this type that is never set reads as Undefined, the 0 member.
    ''' </summary>
    Enum ELicenseProviderType
        Undefined = 0
        ' The license is stored in a txt file
        File = 1
        ' The license is stored in the Windows registry
        Registry = 2
        ' The license is requested from a central license server
        LicenseServer = 3
    End Enum

    ''' <summary>
    ''' ReadLicenses maps Normal, Demo and Subscription onto the writer's enum by name. Unknown and
    ''' Undefined both become the writer's Undefined.
    ''' </summary>
    Enum ELicenseType
        Undefined = 0
        ' license is not checked yet, is read from license info source
        Unknown = 1
        ' a normal unlimited license
        Normal = 2
        ' a limited demo license
        Demo = 3
        ' a network floating license / VDI
        Subscription = 4
    End Enum

    ReadOnly Property LicenseProviderType() As ELicenseProviderType
    ReadOnly Property LicenseType() As ELicenseType
    ReadOnly Property LicenseProductVersion As Version

    ReadOnly Property HasValidLicenses() As Boolean
    ReadOnly Property LicenseErrorText As String

    ReadOnly Property LicenseStart As DateTime
    ReadOnly Property LicenseEnd As DateTime
    ReadOnly Property LicenseInfos() As List(Of ToolLicenseInfo)
    ReadOnly Property LicenseNames() As String()
    ReadOnly Property LicenseToolsCount() As Integer
    ''' <summary>
    ''' ReadLicenses treats a count of zero or less as an unreadable or outdated license file and
    ''' stores nothing.
    ''' </summary>
    ReadOnly Property LicenseCount() As Integer


    ''' <summary>
    ''' Callers treat a result of zero or less as expired.
    ''' </summary>
    Function GetDaysToLicenseEnd(ByVal today As Date) As Integer

    Function RequestLicense(ByVal toolIndex As Integer,
                            ByVal toolShortName As String,
                            ByVal ToolUID As String,
                            ByVal version As Version) As ILicenseProvider.ELicenseStatus
    Sub ReturnLicense(ByVal toolUid As String)

End Interface

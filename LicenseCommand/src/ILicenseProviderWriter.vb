''' <summary>
''' Contract for writing a list of tool licenses, with product version, licensed tool count, license
''' type and license count, to the storage kind reported by LicenseProviderType; each call returns a
''' Boolean.
''' </summary>
Interface ILicenseProviderWriter

    Enum ELicenseProviderType
        Undefined
        File
        ServerFile
        Registry
    End Enum

    ReadOnly Property LicenseProviderType As ELicenseProviderType

    Enum ELicenseType
        Undefined
        Normal
        Demo
        Subscription
        Nodelocked
    End Enum

    Function WriteLicenses(ByVal productVersion As Version, ByVal licensedToolsCount As Integer, ByVal licenseType As ELicenseType, ByVal LicenseCount As Integer, ByVal licenses As List(Of ToolLicenseInfo)) As Boolean

    ''' <summary>
    ''' Takes the same inputs as the overload above, plus a start and end date for the licenses.
    ''' </summary>
    Function WriteLicenses(ByVal productVersion As Version, ByVal LicensedToolsCount As Integer, ByVal licenseType As ELicenseType, ByVal LicenseCount As Integer, ByVal startDate As DateTime, ByVal endDate As DateTime, ByVal licenses As List(Of ToolLicenseInfo)) As Boolean

End Interface

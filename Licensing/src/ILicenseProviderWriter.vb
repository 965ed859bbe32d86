''' <summary>
''' Defines an interface to write a license.
''' </summary>
Friend Interface ILicenseProviderWriter

    ReadOnly Property LicenseProviderType() As ELicenseProviderType

    ''' <summary>
    ''' This overload takes no start or end date; the overload below also takes the license period.
    ''' </summary>
    Function WriteLicenses(ByVal productVersion As System.Version,
                           ByVal licensedToolsCount As Integer,
                           ByVal licenseType As ELicenseType,
                           ByVal LicenseCount As Integer,
                           ByVal licenses As List(Of ToolLicenseInfo)) As Boolean

    Function WriteLicenses(ByVal productVersion As System.Version,
                           ByVal LicensedToolsCount As Integer,
                            ByVal licenseType As ELicenseType,
                            ByVal LicenseCount As Integer,
                            ByVal startDate As Date,
                            ByVal endDate As Date,
                            ByVal licenses As List(Of ToolLicenseInfo)) As Boolean

    ''' <summary>
    ''' LicenseServer is absent and ServerFile takes 2, so Registry is 3 here versus 2 in the
    ''' reader's enum.
    ''' </summary>
    Enum ELicenseProviderType
        Undefined = 0
        File
        ServerFile
        Registry
    End Enum

    ''' <summary>
    ''' Nodelocked = 4 has no reader counterpart, and Normal is 1 here but 2 in the reader's enum.
    ''' </summary>
    Enum ELicenseType
        Undefined = 0
        Normal
        Demo
        Subscription
        Nodelocked
    End Enum

End Interface

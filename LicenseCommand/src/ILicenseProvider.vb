''' <summary>
''' Pairs a reader that supplies licenses with an optional writer. In this program the writer is
''' Nothing whenever licenses are only read from the registry.
''' </summary>
Friend Interface ILicenseProvider

    ''' <summary>
    ''' An enum variable that is never assigned holds 0, so it reads as LicenseInvalid, not Unknown.
    ''' </summary>
    Enum ELicenseStatus
        ''' Value not assigned
        Unknown = -1
        LicenseInvalid = 0
        ''' no license, not installed
        NoLicense = 1
        ''' License not needed, we don't care
        LicenseNotNeeded = 2
        ''' wrong version, not valid
        LicenseVersionFail = 3
        ''' Expired
        LicenseDateFail = 4
        LicenseAvailable = 5
    End Enum
    ReadOnly Property LicenseSource As ILicenseProviderReader
    ReadOnly Property LicenseDestination As ILicenseProviderWriter
    Function RequestLicense(ByVal toolIndex As Integer,
                            ByVal toolShortName As String,
                            ByVal ToolUID As String,
                            ByVal version As Version) As ELicenseStatus
    Sub ReturnLicense(ByVal toolUid As String)

    ReadOnly Property RequestedProductVersion As Version

    ''' <summary>
    '''  Number of days which in advance a warning will be issued if a licence will run out of date
    '''  Default: 30 days
    ''' </summary>
    ReadOnly Property LicenseWarnThreshold() As Integer
    ReadOnly Property LicenseErrorText As String
End Interface

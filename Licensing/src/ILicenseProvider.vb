''' <summary>
''' Interface to be implemented by all license objects:
''' when datetime is out of reach: enddate - 4 days
''' </summary>
''' <remarks></remarks>
Friend Interface ILicenseProvider
    ReadOnly Property LicenseSource() As ILicenseProviderReader
    ReadOnly Property LicenseDestination() As ILicenseProviderWriter

    Function RequestLicense(ByVal toolIndex As Integer, ByVal toolShortName As String,
                            ByVal ToolUID As String, ByVal version As System.Version) As ELicenseStatus
    Sub ReturnLicense(ByVal toolUid As String)

    ReadOnly Property RequestedProductVersion As System.Version

    ReadOnly Property LicenseWarnThreshold As Integer
    ReadOnly Property LicenseErrorText As String

    ''' <summary>
    ''' Numbering starts at Unknown = -1, so LicenseInvalid is 0 and LicenseAvailable is 5.
    ''' Reordering the members changes the stored and compared numbers.
    ''' </summary>
    Enum ELicenseStatus
        Unknown = -1
        LicenseInvalid
        NoLicense
        LicenseNotNeeded
        LicenseVersionFail
        LicenseDateFail
        LicenseAvailable
    End Enum

End Interface

' Answers ILicenseProvider through a license reader, with a writer and the requested product
' version fixed in the constructor. Requests, returns, error text and warning thresholds all come
' from the reader; the writer and version are only stored and exposed. With no reader, requests
' give Unknown, the threshold is 0 and the error text is Nothing.
#Region "license provider"

Friend Class ToolLicenseProvider
    Implements ILicenseProvider

    ''' <summary>
    ''' LicenseWarnThreshold uses these values by license type: 5 for Demo and 14 for Subscription.
    ''' </summary>
    Private Const _WARN_DEMO_THRESHOLD As Integer = 5
    Private Const _WARN_SUBSCRIPTION_THRESHOLD As Integer = 14

    Private _LicenseSource As ILicenseProviderReader
    Private _LicenseDestination As ILicenseProviderWriter

    Private _RequstedProductVersion As Version

    ''' <summary>
    ''' Private so code outside the class cannot create a provider without a reader, writer and
    ''' version.
    ''' </summary>
    Private Sub New()

    End Sub

    Public Sub New(licenseReader As ILicenseProviderReader, licenseWriter As ILicenseProviderWriter, requstedVersion As Version)
        _LicenseSource = licenseReader
        _LicenseDestination = licenseWriter
        _RequstedProductVersion = requstedVersion
    End Sub

    Public ReadOnly Property LicenseSource As ILicenseProviderReader Implements ILicenseProvider.LicenseSource
        Get
            Return _LicenseSource
        End Get
    End Property

    Public ReadOnly Property LicenseDestination As ILicenseProviderWriter Implements ILicenseProvider.LicenseDestination
        Get
            Return _LicenseDestination
        End Get
    End Property

    Public ReadOnly Property RequestedProductVersion As Version Implements ILicenseProvider.RequestedProductVersion
        Get
            Return _RequstedProductVersion
        End Get
    End Property


    Public ReadOnly Property LicenseWarnThreshold As Integer Implements ILicenseProvider.LicenseWarnThreshold
        Get
            ' With no reader the null-conditional gives Nothing, which the If treats as False, so
            ' 0 is returned. License types other than Demo or Subscription also give 0.
            If _LicenseSource?.HasValidLicenses Then
                If _LicenseSource.LicenseType = ILicenseProviderReader.ELicenseType.Demo Then
                    Return _WARN_DEMO_THRESHOLD
                ElseIf _LicenseSource.LicenseType = ILicenseProviderReader.ELicenseType.Subscription Then
                    Return _WARN_SUBSCRIPTION_THRESHOLD
                Else
                    Return 0 'unlimited or infinite licens, no warning needed
                End If
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property LicenseErrorText As String Implements ILicenseProvider.LicenseErrorText
        Get
            Return LicenseSource?.LicenseErrorText
        End Get
    End Property

    Public Function RequestLicense(toolIndex As Integer, toolShortName As String, ToolUID As String, version As Version) As ILicenseProvider.ELicenseStatus Implements ILicenseProvider.RequestLicense
        If _LicenseSource Is Nothing Then
            Return ILicenseProvider.ELicenseStatus.Unknown
        End If

        ' A reader without valid licenses is refused here, before any per-tool request reaches it.
        If Not _LicenseSource.HasValidLicenses Then
            Return ILicenseProvider.ELicenseStatus.LicenseInvalid
        End If

        Return _LicenseSource.RequestLicense(toolIndex, toolShortName, ToolUID, version)

    End Function

    Public Sub ReturnLicense(toolUid As String) Implements ILicenseProvider.ReturnLicense
        ' Called on the reader with no Nothing check, so a reader must have been supplied.
        LicenseSource.ReturnLicense(toolUid)
    End Sub

End Class
#End Region

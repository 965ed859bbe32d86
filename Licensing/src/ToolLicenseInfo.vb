''' <summary>
''' container class for license information
''' </summary>
''' <remarks></remarks>
Friend Class ToolLicenseInfo
    ''' <summary>
    ''' Each property reads and writes its field directly, with no validation. Unset values keep
    ''' their type defaults: 0 for the index and count, and Nothing for the strings and the version.
    ''' </summary>
    Private _LicIndex As Integer
    Private _LicUID As String
    Private _LicName As String
    Private _LicShortName As String
    Private _LicVersion As Version
    ''' <summary>
    ''' No range check is made, so a zero or negative count is kept as given.
    ''' </summary>
    Private _LicenseCount As Integer
    ''' <summary>
    ''' Nothing ties the two dates together: a start after the end is stored as given, and both hold
    ''' the default Date value until set.
    ''' </summary>
    Private _LicStartDate As Date
    Private _LicEndDate As Date

    Public Property LicIndex() As Integer
        Get
            Return _LicIndex
        End Get
        Set(ByVal value As Integer)
            _LicIndex = value
        End Set
    End Property
    Public Property LicUID() As String
        Get
            Return _LicUID
        End Get
        Set(ByVal value As String)
            _LicUID = value
        End Set
    End Property

    Public Property LicName() As String
        Get
            Return _LicName
        End Get
        Set(ByVal value As String)
            _LicName = value
        End Set
    End Property

    Public Property LicShortName() As String
        Get
            Return _LicShortName
        End Get
        Set(ByVal value As String)
            _LicShortName = value
        End Set
    End Property

    Public Property LicVersion() As Version
        Get
            Return _LicVersion
        End Get
        Set(ByVal value As Version)
            _LicVersion = value
        End Set
    End Property

    Public Property LicenseCount() As Integer
        Get
            Return _LicenseCount
        End Get
        Set(ByVal value As Integer)
            _LicenseCount = value
        End Set
    End Property


    Public Property LicStartDate() As Date
        Get
            Return _LicStartDate
        End Get
        Set(ByVal value As Date)
            _LicStartDate = value
        End Set
    End Property

    Public Property LicEndDate() As Date
        Get
            Return _LicEndDate
        End Get
        Set(ByVal value As Date)
            _LicEndDate = value
        End Set
    End Property
End Class

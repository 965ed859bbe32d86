Imports VALRETIA.Framework.Config

''' <summary>
''' The License Manager's own settings (window positions, last licence folder). They are kept
''' in the private options file AppData\TeldaVio\SE_Tools\Licensing.xml. The License Manager has no
''' global options of its own, so the global path it is given is not used.
''' </summary>
Friend Class MyProgramOptions
    Private _Options As ProgramOptions
    Private _PrivateOptions As ToolPrivateProperties

    'private name
    Private Const MY_NAME As String = "Licensing"

    ' Private config file path
    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "TeldaVio\SE_Tools"

    Public Sub New(GPath As String)
        _Options = New ProgramOptions(MY_NAME)
        _Options.GlobalOptType = ProgramOptions.OptTypeGlobal.Single
        _Options.PrivateOptType = ProgramOptions.OptTypePrivate.Single
        InitProfiles()
    End Sub

    Friend ReadOnly Property PrivateConfig() As ToolPrivateProperties
        Get
            Return _PrivateOptions
        End Get
    End Property

    Public Sub SaveMyUserChanges()
        _Options.SaveUserChanges()
    End Sub

    ''' <summary>
    ''' Reads the private file into a new ToolPrivateProperties; a missing file is created with the
    ''' defaults. A file that cannot be read leaves the defaults in place.
    ''' </summary>
    Private Sub InitProfiles()
        _PrivateOptions = New ToolPrivateProperties()
        _Options.PrivatePath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), PRIVATE_CONFIG_FILE_SUB_PATH)
        _Options.AddPrivateOption(_PrivateOptions)
        _Options.InitializePrivate()
    End Sub

End Class

''' <summary>
''' Private settings of the License Manager. Widths and heights start at the designed sizes.
''' </summary>
Public Class ToolPrivateProperties
    Public Property MainFormTop As Integer = 100
    Public Property MainFormLeft As Integer = 100
    Public Property MainFormWidth As Integer = 550
    Public Property MainFormHeight As Integer = 500
    Public Property PrefsFormTop As Integer = 120
    Public Property PrefsFormLeft As Integer = 120
    Public Property PrefsFormWidth As Integer = 550
    Public Property PrefsFormHeight As Integer = 350
    Public Property LastUsedLicPath As String = ""
End Class

Option Compare Text

''' <summary>
''' Options of the General Tolerance tool, on DimEdit's pattern: the private settings (Data) in the
''' user's preferences folder and the (empty) global preferences GlobalPath\GenTol.xml.
''' </summary>
Public Class MyProgramOptions
    Inherits VALRETIA.ToolsBase.ToolOptions

    Private _Data As GenTolData
    Private _GlobalConfig As ToolGlobalPreferences

    Public Sub New(ByVal privateSubPath As String, ByVal globalPath As String, ByVal toolName As String)
        MyBase.New(privateSubPath, globalPath, toolName)
        _Data = New GenTolData
        ' registered before InitializePrivate so that it is read from the private file
        _Options.AddPrivateOption(_Data)
        _Options.InitializePrivate()
        If OptionsFilename <> "" Then
            _GlobalConfig = New ToolGlobalPreferences
            _Options.AddGlobalOption(_GlobalConfig)
            _GlobalPrefError = Not _Options.InitializeGlobal(False)
        End If
    End Sub

    ''' <summary>The user's settings (class and window placement).</summary>
    Friend ReadOnly Property Data As GenTolData
        Get
            Return _Data
        End Get
    End Property
End Class

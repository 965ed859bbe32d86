' Wraps the inherited tool options with one private preferences object and, when an options file
' name is set, one global preferences object, and registers both with the inherited _Options
' container. The constructor calls InitMyProfiles only after the base constructor, so _Options and
' OptionsFilename are already set up when they are read. Assigning PrivateConfig later swaps which
' private object the container holds.
Option Compare Text

Imports SolidEdgeFramework_VALRETIA

Public Class MyProgramOptions
    Inherits VALRETIA.ToolsBase.ToolOptions
    Public Sub New(ByVal privateSubPath As String, ByVal globalPath As String, ByVal toolName As String)
        MyBase.New(privateSubPath, globalPath, toolName)
        ErrorMessage = ""
        InitMyProfiles()
    End Sub

    Friend Property ErrorMessage As String

    Private _PrivateOptions As ToolPrivatePreferences
    Friend Property PrivateConfig() As ToolPrivatePreferences
        Set(ByVal value As ToolPrivatePreferences)
            Dim _OldPO = _PrivateOptions
            _PrivateOptions = value
            ' Both conditions are evaluated, since And does not short-circuit; if either is
            ' Nothing, only the field changes and the container keeps the old object.
            If _Options IsNot Nothing And _PrivateOptions IsNot Nothing Then
                _Options.RemovePrivateOption(_OldPO)
                _Options.AddPrivateOption(_PrivateOptions)
            End If
        End Set
        Get
            PrivateConfig = _PrivateOptions
        End Get
    End Property

    Private _GlobalConfig As ToolGlobalPreferences
    Friend ReadOnly Property GlobalConfig() As ToolGlobalPreferences
        Get
            Return _GlobalConfig
        End Get
    End Property

    Private _GlobalOptions As List(Of VALRETIA.ToolsBase.VersionableOptions)

    Private Sub InitMyProfiles()
        ErrorMessage = ""
        _PrivateOptions = New ToolPrivatePreferences
        _Options.AddPrivateOption(_PrivateOptions)
        _Options.InitializePrivate()
        'Global Prefs
        If OptionsFilename <> "" Then
            _GlobalConfig = New ToolGlobalPreferences
            _Options.AddGlobalOption(_GlobalConfig)
            ' InitializeGlobal returning False marks the global preferences as failed through
            ' _GlobalPrefError.
            _GlobalPrefError = Not _Options.InitializeGlobal(False)
        End If
    End Sub


End Class

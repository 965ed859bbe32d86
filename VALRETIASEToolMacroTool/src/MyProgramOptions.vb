Option Strict On
Option Explicit On

''' <summary>
''' Options of the macro tool: the commands configured in
''' the global preferences GlobalPath\MacRun.xml (GlobalConfig); the tool keeps no private settings.
''' </summary>
Public Class MyProgramOptions
    Inherits VALRETIA.ToolsBase.ToolOptions

    Private _GlobalConfig As ToolGlobalProperties

    Public Sub New(ByVal globalPath As String)
        MyBase.New("TeldaVio\SE_Tools", globalPath, ToolBase.MY_SHORT_NAME)
        If globalPath <> "" Then
            _GlobalConfig = New ToolGlobalProperties
            _Options.AddGlobalOption(_GlobalConfig)
            _GlobalPrefError = Not _Options.InitializeGlobal(False)
        End If
    End Sub

    ''' <summary>The configured commands (ids, targets, environments).</summary>
    Friend ReadOnly Property GlobalConfig As ToolGlobalProperties
        Get
            Return _GlobalConfig
        End Get
    End Property
End Class

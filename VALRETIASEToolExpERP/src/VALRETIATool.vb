' Entry point the host calls through IPBUTool. InitializeToolEx stores the Solid Edge application
' in shared fields, sets the language, loads the options and builds the command set only when the
' version check passes. The command queries then index into ToolCommands by position.
' TerminateTool saves user options and clears the shared references, which other classes read
' through the Friend shared properties.
Imports Microsoft.VisualBasic
Imports System.Collections.ObjectModel

Imports SolidEdgeFramework_VALRETIA
Imports log4net
Imports VALRETIATool.VALRETIAToolInterfaces1
Imports VALRETIA.Framework
Imports VALRETIA.Framework.IO

Public Class VALRETIATool
  Implements IPBUTool

  Public Const VALRETIA_TOOL_INTERFACE = 1
  ''' <summary>
  ''' These are shared, so every instance sees the values set by the latest InitializeToolEx.
  ''' </summary>
  Private Shared _SEApplication As SolidEdgeFramework_VALRETIA.Application
  Private Shared _Nls As Framework.Text.NLS
  Private Shared _Options As MyProgramOptions

  Private ReadOnly _PrivateConfigSubPath As String = "TeldaVio\SE_Tools"
  Dim logger As log4net.ILog = Nothing

  Private _Commands As ToolCommands
  ''' <summary>
  ''' _IsInitialized gates passing the help file on to the commands. _CommandsUnlocked gates
  ''' StartCommand and GetUpdatedUICommand.
  ''' </summary>
  Private _IsInitialized As Boolean = False
  Private _CommandsUnlocked As Boolean = False
  Private _InitErrorText As String = ""
  Private _HelpFile As String = ""
  Private SE_Teamcenter As Object

#Region "Properties"
  Friend Shared ReadOnly Property SEApplication As SolidEdgeFramework_VALRETIA.Application
    Get
      SEApplication = _SEApplication

    End Get

  End Property
  Friend Shared ReadOnly Property MyNls As Framework.Text.NLS
    Get
      MyNls = _Nls

    End Get

  End Property
  Friend Shared ReadOnly Property MyOptions As MyProgramOptions
    Get
      MyOptions = _Options

    End Get

  End Property
#End Region

#Region "IPBUTool.InitializeTool"
  Public Function InitializeTool(ByVal Language As String, ByRef SEApplication As Object) As Boolean _
                                                                        Implements IPBUTool.InitializeTool
    Return InitializeToolEx(Language, SEApplication, "")

  End Function
  Public Function InitializeToolEx(ByVal Language As String, ByRef SEAppl As Object, GlobalPath As String) As Boolean _
                                                                          Implements IPBUTool.InitializeToolEx

    Dim _HasError As Boolean = False
    logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Dim _RC As Integer
    Dim _Culture As String

    ' A failed cast is swallowed, leaving _SEApplication unchanged.
    Try
      _SEApplication = CType(SEAppl, SolidEdgeFramework_VALRETIA.Application)
    Catch ex As Exception
    End Try

    ' With no application the commands are unlocked without a version check. With one, the major
    ' version must be exactly 225.
    If _SEApplication Is Nothing Then
      _CommandsUnlocked = True
    Else
      _CommandsUnlocked = CheckSEVersion(_SEApplication, 225)
    End If

    ' The NLS object is created once and reused; after TerminateTool sets it to Nothing, the next
    ' call creates it again.
    If _Nls Is Nothing Then _Nls = New Framework.Text.NLS

    If Language = "" Then
      _Culture = "en-US"
    Else
      _Culture = Language
    End If

    ' SetMyLanguage falls back to en-US itself, so only an empty result counts as an error here.
    If Me.SetMyLanguage(_Culture) = "" Then _HasError = True

    _Options = New MyProgramOptions(_PrivateConfigSubPath, GlobalPath, "ExpERP")
    ' An error occurs when global preferences are missing or any options error text exists. It
    ' shows a message box and marks the error, but logging and command creation below still run.
    If Not _Options.HasGlobalPrefs Or Not _Options.ErrorMessage = "" Then
      _InitErrorText = _Options.GlobalPrefsError & "." & vbCr & vbCr & _Nls.GetNLString("Preferences.GetHelp", _RC)
      logger.Error(_InitErrorText)
      MsgBox(_Nls.GetNLString("Preferences.Configuration", _RC, _Options.GlobalPrefsFilename & vbCrLf & vbCrLf &
                                                                 _Options.GlobalPrefsError & vbCrLf & vbCrLf & _Nls.GetNLString("Preferences.GetHelp", _RC)),
          MsgBoxStyle.Exclamation, _Nls.GetNLString("VALRETIATool.ToolName", _RC))
      _HasError = True

    End If

    ' The help file set before initialisation is passed on here.
    If _CommandsUnlocked Then
      _Commands = New ToolCommands
      _Commands.HelpFile = _HelpFile
    End If

    VALRETIAIndentConverter.Indent = 2
    logger.Info("Start VALRETIA Tool")
    logger.Info("global options : " & _Options.GlobalPrefsFilename)
    logger.Info("private options: " & _Options.PrivatePrefsFilename)
    VALRETIAIndentConverter.Indent = 0

    ' Example: version 225 with a configuration error gives False, and _CommandsUnlocked is then
    ' cleared. StartCommand does nothing afterwards, although the _Commands already built still
    ' supply texts.
    _IsInitialized = (Not _HasError) And _CommandsUnlocked

    If _HasError Then
      _CommandsUnlocked = False
    End If

    Return _IsInitialized

  End Function
#End Region

#Region "IPBUTool.TerminateTool"
  ''' <summary>
  ''' _Options is saved and kept; only NLS, the application and the commands are cleared.
  ''' </summary>
  Public Function TerminateTool() As Boolean Implements IPBUTool.TerminateTool

    ' Save user changes of options
    _Options.SaveMyUserChanges()

    ' Set all references to nothing
    _Nls = Nothing
    _SEApplication = Nothing
    _Commands = Nothing
    _IsInitialized = False

    Return True

  End Function
#End Region

#Region "IPBUTool.GetUICommand..."
  ''' <summary>
  ''' Without commands, one entry is reported. GetCommandText then shows the tool name and
  ''' GetCommandStatusBar shows the initialisation error.
  ''' </summary>
  Public Function GetCommandCount() As Integer Implements IPBUTool.GetCommandCount

    If _Commands Is Nothing Then
      Return 1
    Else
      Return _Commands.CommandInfos.Count
    End If

  End Function

  Public Function GetCommandText(ByVal i As Short) As String Implements IPBUTool.GetCommandText

    Dim _RC As Integer
    If _Commands Is Nothing Then Return _Nls.GetNLString("VALRETIATool.ToolName", _RC)
    Return _Commands.CommandInfos(i).CommandText

  End Function

  Public Function GetCommandDescription(ByVal i As Short) As String Implements IPBUTool.GetCommandDescription

    Return _Commands.CommandInfos(i).CommandToolTip

  End Function

  Public Function GetCommandStatusBar(ByVal i As Short) As String Implements IPBUTool.GetCommandStatusBar

    If _Commands Is Nothing Then
      Return _InitErrorText
    ElseIf _InitErrorText = "" Then
      Return _Commands.CommandInfos(i).CommandStatusText
    Else
      ' The initialisation error is put in front of the command's own status text.
      Return _InitErrorText & vbCr & _Commands.CommandInfos(i).CommandStatusText
    End If

  End Function

  Public Function GetCommandGroup(ByVal i As Short) As String Implements IPBUTool.GetCommandGroup

    Return _Commands.CommandInfos(i).CommandGroup

  End Function

  Public Function GetCommandIconFile(ByVal i As Short) As String Implements IPBUTool.GetCommandIconFile

    Return _Commands.CommandInfos(i).CommandIcon

  End Function

  Public Function GetCommandStyle(ByVal i As Short) As Integer Implements IPBUTool.GetCommandStyle

    Return _Commands.CommandInfos(i).CommandStyle

  End Function

  ''' <summary>
  ''' Help contexts are 1-based: index 0 gives 1.
  ''' </summary>
  Public Function GetHelpContext(ByVal i As Short) As Integer Implements IPBUTool.GetHelpContext

    Return i + 1

  End Function

  Public Function GetHelpFile(ByVal i As Short) As String Implements IPBUTool.GetHelpFile

    Return _HelpFile

  End Function

  ''' <summary>
  ''' The value is always stored; it reaches the commands now only after a successful
  ''' initialisation.
  ''' </summary>
  Public Sub SetHelpFile(ByVal HelpFile As String) Implements IPBUTool.SetHelpFile

    _HelpFile = HelpFile
    If _IsInitialized Then
      _Commands.HelpFile = _HelpFile
    End If

  End Sub

#End Region

#Region "IPBUTool.StartCommand"
  ''' <summary>
  ''' Only index 0 (or below) is started, and only when the commands are unlocked and the host
  ''' passed a document.
  ''' </summary>
  Public Sub StartCommand(ByVal CmdIndex As Short, ByRef SEDocument As Object) Implements IPBUTool.StartCommand

    If Not _CommandsUnlocked Then
      Return
    ElseIf CmdIndex >= 1 Then
      Return
    End If
    If SEDocument Is Nothing Then
      MsgBox("Keine Referenz auf SE Dokument")
      Return
    End If

    ' The commands are recreated if they were cleared, for example by TerminateTool, which does
    ' not reset _CommandsUnlocked.
    If _Commands Is Nothing Then _Commands = New ToolCommands

    _Commands.StartCommand(CmdIndex)

  End Sub

#End Region

#Region "GetUpdateUICommand"
  Public Function GetUpdatedUICommand(ByVal i As Short) As Integer Implements IPBUTool.GetUpdatedUICommand

    If _CommandsUnlocked Then
      Return _Commands.GetActivation(i, _SEApplication)
    Else
      Return 0
    End If

  End Function

  ''' <summary>
  ''' The requested id is lowercased before comparison with each stored Catid. Returns Nothing when
  ''' there are no commands or no match.
  ''' </summary>
  Public Function GetEnvironmentCommands(EnvCatid As String) As Collection(Of Integer) Implements IPBUTool.GetEnvironmentCommands

    Dim _result As Collection(Of Integer) = Nothing
    If _Commands Is Nothing Then Return _result
    For Each _env As EnvCommands In _Commands.Environments
      If EnvCatid.ToLower = _env.Catid Then
        _result = _env.CommandIDs
        Exit For

      End If
    Next
    Return _result

  End Function

#End Region

#Region "Utilities zur Unterstützung"
  ''' <summary>
  ''' A TestVersion of 0 turns the check off. Otherwise the text before the first dot of
  ''' Application.Version is compared; for example "225.00.03" gives 225, which matches 225.
  ''' </summary>
  Private Function CheckSEVersion(Application As SolidEdgeFramework_VALRETIA.Application,
                                  TestVersion As Integer) _
                                  As Boolean
    Dim _RetValue As Boolean = False

    If Not (TestVersion = 0) Then
      If Application Is Nothing Then
        _RetValue = False
      Else
        _RetValue = (CInt(Application.Version.Split(New Char() {"."c})(0)) = TestVersion)
      End If
    Else
      _RetValue = True
    End If

    Return _RetValue

  End Function

#End Region

#Region "Language"

  ''' <summary>
  ''' Returns the language actually in effect. If loading the requested culture fails, it switches
  ''' to en-US without reporting the error.
  ''' </summary>
  Private Function SetMyLanguage(Culture As String) As String
    Dim _LastError As String

    _Nls.LangFilePath = ""
    _Nls.AppName = "ExpERP"
    _Nls.LangFilePath = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
    _Nls.Language = Culture
    _LastError = _Nls.LastError
    If Not _LastError = "" Then
      _Nls.Language = "en-US"
    End If

    Return (_Nls.Language)

  End Function

#End Region

End Class

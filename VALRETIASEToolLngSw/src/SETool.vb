' Connects the LngSw tool to a host application through the IPBUTool and IPBUToolInfo interfaces.
' The host calls InitializeTool or InitializeToolEx first, and both pass their arguments to
' Initialize. Initialize fills shared fields that other classes read through the Friend
' properties: the application, the add-in wrapper, the NLS text source, the options and the
' ToolCommands. Command queries such as text, icon and style index straight into
' ToolCommands.CommandDefinitions, while StartCommand and GetUpdatedUICommand hand off to
' ToolCommands. TerminateTool saves user options and clears shared state, so Initialize has to run
' again before commands are used.
Imports System.IO
Imports System.Xml.Serialization
Imports System.ComponentModel

Imports System.Reflection

Public Class VALRETIATool
    Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool
    Public Const VALRETIA_TOOL_INTERFACE = 1
    ''' <summary>
    ''' Because this is False, Initialize always takes its Else branch, which unlocks commands. The
    ''' global preference file check and its message box never run.
    ''' </summary>
    Private Const _CheckLicence As Boolean = False
    Private logger As log4net.ILog = Nothing

    Private _IsInitialized As Boolean = False

    Private _CommandsUnlocked As Boolean = False

    Private _HelpFile As String = ""
    ''' <summary>
    ''' These are Shared so other classes can reach them through the Friend properties without
    ''' holding an instance. Each call to Initialize, from any instance, replaces them.
    ''' </summary>
    Private Shared _SEApplication As SolidEdgeFramework_VALRETIA.Application
    Private Shared _SolidAddin As SolidEdgeAddin
    Private Shared _ToolCommands As ToolCommands
    Friend Shared ReadOnly Property SEApplication As SolidEdgeFramework_VALRETIA.Application
        Get
            Return _SEApplication
        End Get
    End Property
    Friend Shared ReadOnly Property ToolAddin As SolidEdgeAddin
        Get
            Return _SolidAddin
        End Get
    End Property
    Friend Shared ReadOnly Property ToolNls As VALRETIA.Framework.Text.NLS
        Get
            Return _Nls
        End Get
    End Property
    Friend Shared ReadOnly Property ToolOptions As MyProgramOptions
        Get
            Return _ToolOptions
        End Get
    End Property
    Friend Shared ReadOnly Property MyCommands As ToolCommands
        Get
            Return _ToolCommands
        End Get
    End Property
    Private Shared _Nls As VALRETIA.Framework.Text.NLS
    Private Shared _ToolOptions As MyProgramOptions
    Private _culture As String
    Private SE_Teamcenter As Object
    ''' <summary>
    ''' A host object that is not a SolidEdgeFramework_VALRETIA.Application becomes Nothing through
    ''' TryCast, and the global path stays empty.
    ''' </summary>
    Public Overloads Function InitializeTool(ByVal Language As String, ByRef SEApplication As Object) As Boolean Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.InitializeTool
        If SEApplication Is Nothing Then
            Return Initialize(Language, Nothing, Nothing, "")
        Else
            Return Initialize(Language, Nothing, TryCast(SEApplication, SolidEdgeFramework_VALRETIA.Application), "")
        End If
    End Function
    ''' <summary>
    ''' When SEApplication is Nothing the given GlobalPath is still passed on.
    ''' </summary>
    Public Overloads Function InitializeToolEx(ByVal Language As String, ByRef SEApplication As Object, ByVal GlobalPath As String) As Boolean Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.InitializeToolEx
        If SEApplication Is Nothing Then
            Return Initialize(Language, Nothing, Nothing, GlobalPath)
        Else
            Return Initialize(Language, Nothing, TryCast(SEApplication, SolidEdgeFramework_VALRETIA.Application), GlobalPath)
        End If
    End Function
    ''' <summary>
    ''' Returns True only when a language was set and commands are unlocked. SEAppl is typed Object
    ''' and narrowed with TryCast, so any object that is not an application leaves _SEApplication
    ''' Nothing.
    ''' </summary>
    Public Function Initialize(ByVal Language As String, ByVal SEAddin As SolidEdgeFramework_VALRETIA.AddIn, ByVal SEAppl As Object, ByVal GlobalPath As String) As Boolean
        Dim Useless_Key As Boolean = False
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
        _SEApplication = TryCast(SEAppl, SolidEdgeFramework_VALRETIA.Application)
        ' A supplied add-in is wrapped in MyAddin. Otherwise a SolidEdgeAddin is built around the
        ' application, which may itself be Nothing.
        If SEAddin IsNot Nothing Then
            _SolidAddin = New MyAddin(SEAddin)
        Else
            _SolidAddin = New SolidEdgeAddin(_SEApplication)
        End If
        ' Both arguments being Nothing means the tool is running without a host. VB's And
        ' evaluates both operands here.
        If SEAddin Is Nothing And SEAppl Is Nothing Then
            ' we are started from SETool
            _CommandsUnlocked = True
        Else
            ' CheckSEVersion is called with its default TestVersion of 0, so it returns True and
            ' commands are unlocked for any application version.
            _CommandsUnlocked = CheckSEVersion(_SEApplication)
        End If
        ' The NLS object is created once and kept across repeated Initialize calls until
        ' TerminateTool sets it to Nothing.
        If _Nls Is Nothing Then

            _Nls = New VALRETIA.Framework.Text.NLS()
        End If
        If Language = "" Then
            _culture = "en-US"
        Else
            _culture = Language
        End If


        ' SetMyLanguage returns the language NLS ended up with. An empty result is remembered in
        ' Useless_Key and makes Initialize return False at the end, though options, commands and
        ' logging are still set up.
        If SetMyLanguage(_culture) = "" Then
            Useless_Key = True
        End If

        _ToolOptions = New MyProgramOptions(GlobalPath)
        Dim FoundError As Integer
        If (_CheckLicence And (Not _ToolOptions.HasGlobalPrefs)) Then
            'When using additional Licenses, the global preference file MUST be installed
            _CommandsUnlocked = False
            MsgBox(_Nls.GetNLString("MessageText.ErrorPreferenceFile", FoundError, _ToolOptions.GlobalPrefsError), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "LngSw")
        Else
            _CommandsUnlocked = True
        End If

        ' SEApplication here is the shared property, not a parameter. A locked tool with a host
        ' stops before commands are built, while a locked tool without a host still logs its
        ' option files.
        If Not _CommandsUnlocked And SEApplication IsNot Nothing Then
            Return False
        End If
        If _CommandsUnlocked Then
            ' HelpFile is copied from _HelpFile, so a SetHelpFile call made before initialization
            ' still reaches the commands.
            _ToolCommands = New ToolCommands
            _ToolCommands.HelpFile = _HelpFile
        End If

        VALRETIA.Framework.IO.VALRETIAIndentConverter.Indent = 2
        logger.Info("Start VALRETIA Tool")
        logger.Info("global options : " & _ToolOptions.GlobalPrefsFilename)
        logger.Info("private options: " & _ToolOptions.PrivatePrefsFilename)
        VALRETIA.Framework.IO.VALRETIAIndentConverter.Indent = 0
        ' Example: language "de-DE" set successfully and commands unlocked gives True; an empty
        ' SetMyLanguage result gives False.
        _IsInitialized = Not Useless_Key And _CommandsUnlocked
        Return _IsInitialized
    End Function
    Public Overloads Function TerminateTool() As Boolean Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.TerminateTool
        ' User option changes are saved before the shared references are dropped. _ToolOptions
        ' itself is kept, so this works again on a second call.
        _ToolOptions.SaveMyUserChanges()
        _Nls = Nothing
        _SEApplication = Nothing
        _ToolCommands = Nothing
        _IsInitialized = False
        Return True
    End Function

    ''' <summary>
    ''' Reports 0 while no ToolCommands exist, for example before Initialize or after TerminateTool.
    ''' </summary>
    Public Function GetCommandCount() As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandCount
        If _ToolCommands Is Nothing Then
            Return 0
        Else
            Return MyCommands.CommandDefinitions.Count
        End If
    End Function
    ''' <summary>
    ''' i is a zero-based index into CommandDefinitions and must lie between 0 and GetCommandCount
    ''' minus 1. The same holds for the getters that follow.
    ''' </summary>
    Public Function GetCommandText(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandText
        Return MyCommands.CommandDefinitions(i).CommandText
    End Function
    Public Function GetCommandDescription(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandDescription
        Return MyCommands.CommandDefinitions(i).CommandToolTip
    End Function
    Public Function GetCommandStatusBar(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandStatusBar
        Return MyCommands.CommandDefinitions(i).CommandStatusText
    End Function
    Public Function GetCommandGroup(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandGroup
        Return MyCommands.CommandDefinitions(i).CommandGroup
    End Function
    Public Function GetCommandIconFile(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandIconFile
        Return MyCommands.CommandDefinitions(i).CommandIcon
    End Function
    Public Function GetCommandStyle(ByVal i As Short) As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandStyle
        Return MyCommands.CommandDefinitions(i).CommandStyle
    End Function
    Public Function GetHelpContext(ByVal i As Short) As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetHelpContext
        ' Help contexts are one-based: command 0 maps to context 1, matching the Cmd1 key
        ' numbering used in ToolCommands.
        Return i + 1
    End Function
    Public Function GetHelpFile(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetHelpFile
        Return _HelpFile
    End Function
    Public Sub SetHelpFile(ByVal HelpFile As String) Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.SetHelpFile
        ' The value is always stored. It is pushed to the commands only after initialization,
        ' because Initialize copies _HelpFile itself at creation.
        _HelpFile = HelpFile
        If _IsInitialized Then
            _ToolCommands.HelpFile = _HelpFile
        End If
    End Sub
    ''' <summary>
    ''' Only runs while commands are unlocked. Only CmdIndex values below 1 get through, and
    ''' ToolCommands.StartCommand rejects negative ones with a message.
    ''' </summary>
    Public Sub StartCommand(ByVal CmdIndex As Short, ByRef SEDocument As Object) Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.StartCommand
        If _CommandsUnlocked = True Then
            If CmdIndex < 1 Then
                If SEDocument Is Nothing Then
                    MsgBox("Keine Referenz auf SE Dokument")
                    Exit Sub
                End If
                ' The command list is rebuilt here if TerminateTool or a locked Initialize left it
                ' Nothing.
                If _ToolCommands Is Nothing Then
                    _ToolCommands = New ToolCommands
                End If
                _ToolCommands.HelpFile = _HelpFile
                _ToolCommands.StartCommand(CmdIndex)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns 0 while locked. Otherwise it returns 1, or the answer from GetActivation when
    ''' ToolCommands has activation testing switched on, which InitCommandList does.
    ''' </summary>
    Public Function GetUpdatedUICommand(ByVal i As Short) As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetUpdatedUICommand
        If _CommandsUnlocked Then
            GetUpdatedUICommand = 1 'enabled
            If _ToolCommands.TestActivation Then GetUpdatedUICommand = _ToolCommands.GetActivation(i, _SEApplication)
        Else
            GetUpdatedUICommand = 0
        End If
    End Function
    Public Function GetEnvironmentCommands(ByVal EnvCatid As String) As System.Collections.ObjectModel.Collection(Of Integer) Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetEnvironmentCommands
        ' must return the commandIDs for the specified environment as long as Var(env catid) is not impelemted
        ' IDs in list must be in the same range as in tool resource file
        Dim ret As System.Collections.ObjectModel.Collection(Of Integer) = Nothing
        ' The host catid is lowercased to match the lowercase catids stored by
        ' InitEnvironmentList, so the comparison ignores case. An unknown catid leaves the result
        ' Nothing.
        For Each ee As EnvCommands In _ToolCommands.Environments
            If EnvCatid.ToLower = ee.Catid Then
                ret = ee.CommandIDs
                Exit For
            End If
        Next
        Return ret
    End Function


    ''' <summary>
    ''' With TestVersion 0 this always returns True. A nonzero TestVersion converts to True and
    ''' compares the application's major version with it.
    ''' </summary>
    Private Function CheckSEVersion(ByVal Application As SolidEdgeFramework_VALRETIA.Application, Optional ByVal TestVersion As Integer = 0) As Boolean
        CheckSEVersion = False ' default
        If TestVersion Then
            If Application Is Nothing Then
                CheckSEVersion = False
            Else
                ' Example: Version "220.5" splits to "220", which gives True for TestVersion 220
                ' and False for 221.
                CheckSEVersion = CInt(Application.Version.Split(CChar("."))(0)) = TestVersion
            End If
        Else
            CheckSEVersion = True
        End If
    End Function
    ''' <summary>
    ''' Returns the language NLS reports after trying Culture, falling back to en-US when NLS sets
    ''' LastError.
    ''' </summary>
    Private Function SetMyLanguage(ByVal Culture As String) As String
        ' The path is cleared before AppName and the real path are set, so the file is resolved
        ' again for this application name.
        _Nls.LangFilePath = ""
        _Nls.AppName = "LngSw"
        _Nls.LangFilePath = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)

        _Nls.Language = Culture
        If _Nls.LastError <> "" Then
            _Nls.Language = "en-US"
        End If
        SetMyLanguage = _Nls.Language
    End Function
    ''' <summary>
    ''' RC 1, 2 and 3 get specific texts. Any other nonzero code shows the box with empty text and
    ''' still sets FoundError.
    ''' </summary>
    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)
        Dim errtext As String = ""
        If RC <> 0 Then
            If RC = 1 Then
                errtext = "Key: " & Tip & " not found"
            ElseIf RC = 2 Then
                errtext = "Substitute error: " & Tip
            ElseIf RC = 3 Then
                errtext = "Value error: " & Tip
            End If
            MsgBox(errtext, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "LngSw")
            FoundError = True
        End If
    End Sub

End Class
''' <summary>
''' Answers the host's questions about the tool: its name, description, key and language. It keeps
''' its own NLS instance, separate from VALRETIATool's shared one.
''' </summary>
Public Class VALRETIAToolInfo
    Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo
    ''' <summary>
    ''' These defaults hold until SetMyLanguage loads localized text, and SetMyLanguage restores
    ''' them when a key cannot be read.
    ''' </summary>
    Private _ToolName As String = "Language Switch"
    Private _ToolDescription As String = "Switches layer for different languages"
    Private _NLS As VALRETIA.Framework.Text.NLS

    Private _culture As String
    ''' <summary>
    ''' The first call creates NLS with en-US. Later calls return the cached culture.
    ''' </summary>
    Public Function GetLanguage() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetLanguage
        If _NLS Is Nothing Then
            _NLS = New VALRETIA.Framework.Text.NLS
            _culture = SetMyLanguage("en-US")
        End If
        Return _culture
    End Function
    Public Sub SetLanguage(ByVal Language As String) Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.SetLanguage
        If _NLS Is Nothing Then
            _NLS = New VALRETIA.Framework.Text.NLS
        End If
        _culture = SetMyLanguage(Language)
    End Sub
    Public Function GetToolShortName() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolShortName
        ' The same short name is used as the NLS AppName and as the message box title in
        ' VALRETIATool.
        Return "LngSw"
    End Function
    Public Function GetToolName() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolName
        Return _ToolName
    End Function
    Public Function GetToolDescription() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolDescription
        Return _ToolDescription
    End Function
    Public Function GetToolIndex() As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolIndex
        Return 0 ' defined in tool resource
    End Function
    Public Function GetToolKey() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolKey
        Return "{3D9C09B3-D326-4CE2-9C27-347159DF5CDB}" ' defined in tool resource
    End Function
    Public Function GetToolSEVersion() As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolSEVersion
        Return 0 ' application version dependency 0=non spezific
    End Function

    ''' <summary>
    ''' Unlike the version in VALRETIATool, this one shows the NLS error. It returns "" only when
    ''' both the requested culture and the en-US fallback fail.
    ''' </summary>
    Private Function SetMyLanguage(ByVal Culture As String) As String
        _NLS.LangFilePath = ""
        _NLS.AppName = "LngSw"
        _NLS.LangFilePath = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
        _NLS.Language = Culture
        SetMyLanguage = _NLS.Language
        If _NLS.LastError <> "" Then
            MsgBox("Language file error: " & _NLS.LastError, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Language Switch")
            ' No second attempt is made when the requested culture was already en-US. In that case
            ' the function returns whatever NLS reports as the current language.
            If Culture <> "en-US" Then
                _NLS.Language = "en-US"
                If _NLS.LastError <> "" Then
                    MsgBox("Language file error: " & _NLS.LastError, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Language Switch")
                    SetMyLanguage = ""
                Else
                    SetMyLanguage = "en-US"
                End If
            End If
        End If
        Dim FoundError As Integer
        ' A positive FoundError after each lookup puts the hard-coded English text back in place
        ' of the localized name or description.
        _ToolName = _NLS.GetNLString("VALRETIATool.ToolName", FoundError)
        If FoundError > 0 Then _ToolName = "Language Switch"
        _ToolDescription = _NLS.GetNLString("VALRETIATool.ToolDesc", FoundError)
        If FoundError > 0 Then _ToolDescription = "Switches layer for different languages"
    End Function
    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)
        Dim errtext As String = ""
        If RC <> 0 Then
            If RC = 1 Then
                errtext = "Key: " & Tip & " not found"
            ElseIf RC = 2 Then
                errtext = "Substitute error: " & Tip
            ElseIf RC = 3 Then
                errtext = "Value error: " & Tip
            End If
            MsgBox(errtext, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Language Switch")
            FoundError = True
        End If
    End Sub
End Class

Option Compare Text

Imports VALRETIATool.VALRETIAToolInterfaces1

''' <summary>
''' Entry point called by the host (on DimEdit's pattern). One command,
''' "General Tolerances", that opens frmMain. The state is Shared so ToolCommands, frmMain and
''' GenTolFunctions reach the application, options and texts through this class.
''' </summary>
Public Class VALRETIATool
    Implements IPBUTool
    Const _MY_TOOL_COMMAND_COUNT As Integer = 1
    Private ReadOnly _PrivateConfigSubPath As String = "TeldaVio\SE_Tools"
    Dim _CommandsUnlocked As Boolean = False
    Dim _HelpFile As String = ""
    ''' <summary>
    ''' Each per-command array holds _MY_TOOL_COMMAND_COUNT entries, so only index 0.
    ''' InitializeToolEx fills them from the language file, and GetCommandCount takes the command
    ''' count from the length of _CommandTexts.
    ''' </summary>
    Dim _CommandTexts() As String = New String(_MY_TOOL_COMMAND_COUNT - 1) {}
    Dim _CommandToolTip() As String = New String(_MY_TOOL_COMMAND_COUNT - 1) {}
    Dim _CommandDescriptions() As String = New String(_MY_TOOL_COMMAND_COUNT - 1) {}
    Dim _CommandGroups() As String = New String(_MY_TOOL_COMMAND_COUNT - 1) {}
    Dim _CommandIcons() As String = New String(_MY_TOOL_COMMAND_COUNT - 1) {}
    Dim _CommandStyles() As Integer = New Integer(_MY_TOOL_COMMAND_COUNT - 1) {}
    ''' <summary>Environments (lower-case CATIDs) that offer command 0: draft, 2D model, part, sheet metal, assembly and their synchronous forms.</summary>
    Dim _Environments As String() = {"{08244193-B78D-11D2-9216-00C04F79BE98}", "{F6031120-7D99-48a7-95FC-EEE8038D7996}",
                                     "{8DBC3B5F-02D6-4241-BE96-B12EAF83FAE6}", "{26618396-09D6-11d1-BA07-080036230602}",
                                     "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}", "{26618398-09D6-11D1-BA07-080036230602}",
                                     "{9CBF2809-FF80-4dbc-98F2-B82DABF3530F}", "{26618395-09D6-11d1-BA07-080036230602}"}

    ''' <summary>
    ''' Created on the first StartCommand and reused for later starts. TerminateTool asks its
    ''' running command to finish before the reference is dropped.
    ''' </summary>
    Shared _MyCommand As ToolCommands
    Shared _SEApplication As SolidEdgeFramework_VALRETIA.Application
    Shared _Nls As VALRETIA.Framework.Text.NLS
    Shared _ToolOptions As MyProgramOptions

    Friend Shared ReadOnly Property SEApplication As SolidEdgeFramework_VALRETIA.Application
        Get
            Return _SEApplication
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

    Public Function InitializeTool(Language As String, ByRef SEApplication As Object) As Boolean Implements IPBUTool.InitializeTool
        Return InitializeToolEx(Language, SEApplication, "")
    End Function

    ''' <summary>
    ''' Loads the texts (GenTol language file) and the options; with an application the command is
    ''' unlocked only for Solid Edge major version 226, as DimEdit. A global preferences folder is needed.
    ''' </summary>
    Public Function InitializeToolEx(Language As String, ByRef SEAppl As Object, GlobalPath As String) As Boolean Implements IPBUTool.InitializeToolEx
        Dim FoundError As Boolean = False
        Dim RC As Integer
        ' TryCast gives Nothing instead of throwing when the host object is not the expected
        ' application type. Without an application, the version check is skipped and the command
        ' is unlocked.
        _SEApplication = TryCast(SEAppl, SolidEdgeFramework_VALRETIA.Application)
        If _SEApplication Is Nothing Then
            _CommandsUnlocked = True
        Else
            _CommandsUnlocked = CheckSEVersion(_SEApplication, ToolBase.MY_SE_VERSION)
        End If
        ' The text support is reused across repeated initialisations. TerminateTool clears it, so
        ' the next initialisation builds a new one.
        If _Nls Is Nothing Then _Nls = New VALRETIA.Framework.Text.NLS
        _Nls.AppName = ToolBase.MY_SHORT_NAME
        _Nls.LangFilePath = VALRETIA.ToolsBase.ToolBaseFunctions.GetLanguageSource(My.Application.Info.DirectoryPath)
        ' An empty language means en-US. If the requested culture reports an error, en-US is tried
        ' once.
        _Nls.Language = If(Language = "", "en-US", Language)
        If _Nls.LastError <> "" Then _Nls.Language = "en-US"
        ' Only an error that remains after the en-US fallback counts as a setup failure.
        If _Nls.LastError <> "" Then FoundError = True
        ' Without a global preferences folder, setup stops before the options and command texts
        ' are loaded. _ToolOptions then keeps its earlier value, which is Nothing on a first call.
        If GlobalPath = "" Then Return False
        ' MyProgramOptions reads the user's private settings while it is being built, so
        ' Config.Data is ready before frmMain opens.
        _ToolOptions = New MyProgramOptions(_PrivateConfigSubPath, GlobalPath, ToolBase.MY_SHORT_NAME)

        ' Each text is read and then checked at once, because RC is overwritten by the next read.
        ' ShowLangFileError sets FoundError through ByRef, so every key that fails shows its own
        ' message box.
        _CommandTexts(0) = _Nls.GetNLString("Cmd1.CmdText", RC)
        ShowLangFileError(RC, "Cmd1.CmdText", FoundError)
        _CommandToolTip(0) = _Nls.GetNLString("Cmd1.CmdToolTip", RC)
        ShowLangFileError(RC, "Cmd1.CmdToolTip", FoundError)
        _CommandDescriptions(0) = _Nls.GetNLString("Cmd1.CmdDesc", RC)
        ShowLangFileError(RC, "Cmd1.CmdDesc", FoundError)
        _CommandGroups(0) = _Nls.GetNLString("Cmd1.CmdGroup", RC)
        ShowLangFileError(RC, "Cmd1.CmdGroup", FoundError)
        _CommandIcons(0) = _Nls.GetNLString("Cmd1.CmdIcon", RC)
        ShowLangFileError(RC, "Cmd1.CmdIcon", FoundError)
        _CommandStyles(0) = _Nls.GetNLInt("Cmd1.CmdStyle", RC)
        ShowLangFileError(RC, "Cmd1.CmdStyle", FoundError)
        ' A text error makes initialisation return False but does not lock the command.
        ' StartCommand and GetUpdatedUICommand look only at _CommandsUnlocked.
        Return Not FoundError And _CommandsUnlocked
    End Function

    Public Function TerminateTool() As Boolean Implements IPBUTool.TerminateTool
        ' The running command is asked to finish first. The user settings, including the window
        ' placement, are saved afterwards.
        If _MyCommand IsNot Nothing Then _MyCommand.TerminateCommand()
        If _ToolOptions IsNot Nothing Then _ToolOptions.SaveMyUserChanges()
        ' Clearing the texts makes GetCommandCount report 0 until the next initialisation.
        _CommandTexts = Nothing
        _Nls = Nothing
        _SEApplication = Nothing
        _MyCommand = Nothing
        _CommandsUnlocked = False
        Return True
    End Function
    Public Function GetCommandCount() As Integer Implements IPBUTool.GetCommandCount
        If _CommandTexts Is Nothing Then Return 0
        Return _CommandTexts.Length
    End Function
    Public Function GetCommandText(i As Short) As String Implements IPBUTool.GetCommandText
        Return _CommandTexts(i)
    End Function
    Public Function GetCommandDescription(i As Short) As String Implements IPBUTool.GetCommandDescription
        ' The host's description comes from the Cmd1.CmdToolTip text, while the status bar text
        ' below uses Cmd1.CmdDesc.
        Return _CommandToolTip(i)
    End Function
    Public Function GetCommandStatusBar(i As Short) As String Implements IPBUTool.GetCommandStatusBar
        Return _CommandDescriptions(i)
    End Function
    Public Function GetCommandGroup(i As Short) As String Implements IPBUTool.GetCommandGroup
        Return _CommandGroups(i)
    End Function
    Public Function GetCommandIconFile(i As Short) As String Implements IPBUTool.GetCommandIconFile
        Return _CommandIcons(i)
    End Function
    Public Function GetCommandStyle(i As Short) As Integer Implements IPBUTool.GetCommandStyle
        Return _CommandStyles(i)
    End Function
    Public Function GetHelpContext(i As Short) As Integer Implements IPBUTool.GetHelpContext
        ' Help contexts are 1-based, so command 0 maps to context 1.
        Return i + 1
    End Function
    Public Function GetHelpFile(i As Short) As String Implements IPBUTool.GetHelpFile
        Return _HelpFile
    End Function
    Public Sub SetHelpFile(HelpFile As String) Implements IPBUTool.SetHelpFile
        ' The help file is only stored here and returned by GetHelpFile. It is not passed on to
        ' the command.
        _HelpFile = HelpFile
    End Sub
    ''' <summary>
    ''' Starts the command (opens frmMain). Ignored when the command is locked or the index is out
    ''' of range; a document is required.
    ''' </summary>
    Public Sub StartCommand(CmdIndex As Short, ByRef SEDocument As Object) Implements IPBUTool.StartCommand
        If _CommandsUnlocked = False Then Exit Sub
        If CmdIndex >= _MY_TOOL_COMMAND_COUNT Then Exit Sub
        If SEDocument Is Nothing Then
            MsgBox("Keine Referenz auf SE Dokument")
            Exit Sub
        End If
        If _MyCommand Is Nothing Then _MyCommand = New ToolCommands
        _MyCommand.StartCommand(CmdIndex)
    End Sub
    Public Function GetUpdatedUICommand(ByVal i As Short) As Integer Implements IPBUTool.GetUpdatedUICommand
        ' The same answer is given for every index: 1 while the command is unlocked, otherwise 0.
        If _CommandsUnlocked = True Then Return 1 Else Return 0
    End Function
    ''' <summary>Command 0 in the tool's environments; Nothing for any other environment.</summary>
    Public Function GetEnvironmentCommands(EnvCatid As String) As Collections.ObjectModel.Collection(Of Integer) Implements IPBUTool.GetEnvironmentCommands
        For Each Env As String In _Environments
            ' Both sides are lower-cased, so the mixed-case entries match whatever casing the host
            ' sends. The first match returns a new collection that holds command index 0.
            If EnvCatid.ToLower = Env.ToLower Then Return New Collections.ObjectModel.Collection(Of Integer) From {0}
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Only called with an application present. Only the major part of the version string is
    ''' compared: "226.0.1" splits to "226", which gives 226 and passes for MY_SE_VERSION.
    ''' </summary>
    Private Function CheckSEVersion(Application As SolidEdgeFramework_VALRETIA.Application, TestVersion As Integer) As Boolean
        Dim ApplVersion() As String = Application.Version.Split("."c)
        Return CInt(ApplVersion(0)) = TestVersion
    End Function

    ''' <summary>
    ''' Turns a non-zero text lookup code into a message: 1 means a missing key, 2 a substitution
    ''' error and 3 a value error. Any other non-zero code shows an empty message but still marks
    ''' the setup as failed.
    ''' </summary>
    Private Sub ShowLangFileError(RC As Integer, Tip As String, ByRef FoundError As Boolean)
        Dim ErrorText As String = ""
        If RC <> 0 Then
            Select Case RC
                Case 1
                    ErrorText = "Key: " & Tip & " not found"
                Case 2
                    ErrorText = "Substitute error: " & Tip
                Case 3
                    ErrorText = "Value error: " & Tip
            End Select
            MsgBox(ErrorText, MsgBoxStyle.Exclamation, ToolBase.MY_SHORT_NAME)
            FoundError = True
        End If
    End Sub
End Class

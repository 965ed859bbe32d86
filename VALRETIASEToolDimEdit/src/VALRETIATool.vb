' Implements the IPBUTool contract through which a caller initialises, queries and starts this
' tool's commands. InitializeToolEx stores the host application in shared fields and checks its
' major version. It then loads the localised texts of the single command into parallel arrays
' indexed by command number, and maps twelve environment category ids to that command. The getters
' read those arrays by index, StartCommand hands work to a shared ToolCommands instance, and
' TerminateTool saves user options and drops most shared state.
Option Compare Text

Imports VALRETIATool.VALRETIAToolInterfaces1

Public Class VALRETIATool
    Implements IPBUTool
    ''' <summary>
    ''' Size of every per-command array below; command indexes run from 0 to this value minus 1, so
    ''' only index 0 exists.
    ''' </summary>
    Const _MY_TOOL_COMMAND_COUNT As Integer = 1
    ' legen den Pfad fest, wo die private Konfiguration gelesen/geschrieben wird
    Private ReadOnly _PrivateConfigSubPath As String = "TeldaVio\SE_Tools"
    Dim _IsInitialized As Boolean = False
    ''' <summary>
    ''' Set by the version check. When it is False, StartCommand does nothing and
    ''' GetUpdatedUICommand returns 0.
    ''' </summary>
    Dim _CommandsUnlocked As Boolean = False
    Dim _HelpFile As String = ""
    Dim _CommandTexts() As String = New String(_MY_TOOL_COMMAND_COUNT - 1) {}
    Dim _CommandToolTip() As String = New String(_MY_TOOL_COMMAND_COUNT - 1) {}
    Dim _CommandDescriptions() As String = New String(_MY_TOOL_COMMAND_COUNT - 1) {}
    Dim _CommandGroups() As String = New String(_MY_TOOL_COMMAND_COUNT - 1) {}
    Dim _CommandIcons() As String = New String(_MY_TOOL_COMMAND_COUNT - 1) {}
    Dim _CommandStyles() As Integer = New Integer(_MY_TOOL_COMMAND_COUNT - 1) {}
    ''' <summary>
    ''' InitializeToolEx replaces this with a 12-slot array, which GetEnvironmentCommands then
    ''' searches by category id.
    ''' </summary>
    Dim _Environments() As StrucEnvCommands = New StrucEnvCommands(_MY_TOOL_COMMAND_COUNT - 1) {}

    Private Structure StrucEnvCommands
        Friend EnvCatid As String
        Friend CommandIdxs As Collections.ObjectModel.Collection(Of Integer)
    End Structure
    Private _Culture As String

    ''' <summary>
    ''' These fields are shared, so ToolCommands and every instance see the same application,
    ''' command handler, NLS object and options.
    ''' </summary>
    Shared _MyCommand As ToolCommands
    Shared _SEApplication As SolidEdgeFramework_VALRETIA.Application
    Shared _SolidEdgeMPack As Integer
    Shared _Nls As VALRETIA.Framework.Text.NLS
    Shared _SolidEdgeVersion As Integer
    Shared _ToolOptions As MyProgramOptions

    Private Const WM_ERASEBKGND As Long = &H14
    Private Const WM_SETFOCUS As Long = &H7

    Friend Shared ReadOnly Property SEApplication As SolidEdgeFramework_VALRETIA.Application
        Get
            Return _SEApplication
        End Get
    End Property
    Friend Shared ReadOnly Property SolidEdgeVersion As Integer
        Get
            Return _SolidEdgeVersion
        End Get
    End Property
    Friend Shared ReadOnly Property SolidEdgeMPack As Integer
        Get
            Return _SolidEdgeMPack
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
    Friend Shared ReadOnly Property ToolCommandHandler As ToolCommands
        Get
            Return _MyCommand
        End Get
    End Property

    ''' <summary>
    ''' Delegates with an empty global path. When a host application is present, that means no
    ''' options are created and the call returns False.
    ''' </summary>
    Public Function InitializeTool(Language As String, ByRef SEApplication As Object) As Boolean Implements IPBUTool.InitializeTool
        Return InitializeToolEx(Language, SEApplication, "")
    End Function
    Public Function InitializeToolEx(Language As String, ByRef SEAppl As Object, GlobalPath As String) As Boolean Implements IPBUTool.InitializeToolEx
        Dim FoundError As Boolean = False
        Dim RC, iEnv As Integer
        Try
            ' A failed cast is swallowed, and _SEApplication then keeps its earlier value.
            _SEApplication = CType(SEAppl, SolidEdgeFramework_VALRETIA.Application)
        Catch ex As Exception
        End Try
        If _SEApplication Is Nothing Then
            ' With no host application, the commands are unlocked without any version check.
            _CommandsUnlocked = True
        Else
            GetAppVersion(_SEApplication)
            ' Unlocked only when the first version field equals exactly 226, so both lower and
            ' higher major versions stay locked.
            _CommandsUnlocked = CheckSEVersion(_SEApplication, 226)
        End If
        If _Nls Is Nothing Then _Nls = New VALRETIA.Framework.Text.NLS
        If Language = "" Then
            _Culture = "en-US"
        Else
            _Culture = Language
        End If
        ' An empty culture from SetMyLanguage counts as an error, which makes the method return
        ' False at the end.
        If SetMyLanguage(_Culture) = "" Then FoundError = True
        If GlobalPath <> "" Then
            _ToolOptions = New MyProgramOptions(_PrivateConfigSubPath, GlobalPath, "DimEd")
        Else
            ' Without a global path no options object is created. The method stops here with False
            ' when a host is present, and continues without options when it is not.
            If SEApplication IsNot Nothing Then Return False
        End If
        ' Each lookup sets RC, and ShowLangFileError turns a nonzero RC into a message box and
        ' FoundError = True. The next lookups still run, so one bad key does not stop the rest
        ' from loading.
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

        ' wo gibt es meine Kommandos
        _Environments = New StrucEnvCommands(11) {}
        ' iEnv walks from 0 to 11. Each slot gets a lower-cased category id and a new collection
        ' holding only command index 0, so command 0 is listed in all twelve environments.
        iEnv = 0
        ' Ids are stored in lower case to match the lower-cased argument in
        ' GetEnvironmentCommands.
        _Environments(iEnv).EnvCatid = "{08244193-B78D-11D2-9216-00C04F79BE98}".ToLower
        _Environments(iEnv).CommandIdxs = New Collections.ObjectModel.Collection(Of Integer)
        _Environments(iEnv).CommandIdxs.Add(0)
        iEnv += 1
        _Environments(iEnv).EnvCatid = "{F6031120-7D99-48a7-95FC-EEE8038D7996}".ToLower
        _Environments(iEnv).CommandIdxs = New Collections.ObjectModel.Collection(Of Integer)
        _Environments(iEnv).CommandIdxs.Add(0)
        iEnv += 1
        _Environments(iEnv).EnvCatid = "{892A1CDA-12AE-4619-BB69-C5156C929832}".ToLower
        _Environments(iEnv).CommandIdxs = New Collections.ObjectModel.Collection(Of Integer)
        _Environments(iEnv).CommandIdxs.Add(0)
        iEnv += 1
        _Environments(iEnv).EnvCatid = "{8DBC3B5F-02D6-4241-BE96-B12EAF83FAE6}".ToLower
        _Environments(iEnv).CommandIdxs = New Collections.ObjectModel.Collection(Of Integer)
        _Environments(iEnv).CommandIdxs.Add(0)
        iEnv += 1
        _Environments(iEnv).EnvCatid = "{0DDABC90-125E-4cfe-9CB7-DC97FB74CCF4}".ToLower
        _Environments(iEnv).CommandIdxs = New Collections.ObjectModel.Collection(Of Integer)
        _Environments(iEnv).CommandIdxs.Add(0)
        iEnv += 1
        _Environments(iEnv).EnvCatid = "{27B34941-FFCD-4768-9102-0B6698656CEA}".ToLower
        _Environments(iEnv).CommandIdxs = New Collections.ObjectModel.Collection(Of Integer)
        _Environments(iEnv).CommandIdxs.Add(0)
        iEnv += 1
        _Environments(iEnv).EnvCatid = "{26618396-09D6-11d1-BA07-080036230602}".ToLower
        _Environments(iEnv).CommandIdxs = New Collections.ObjectModel.Collection(Of Integer)
        _Environments(iEnv).CommandIdxs.Add(0)
        iEnv += 1
        _Environments(iEnv).EnvCatid = "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}".ToLower
        _Environments(iEnv).CommandIdxs = New Collections.ObjectModel.Collection(Of Integer)
        _Environments(iEnv).CommandIdxs.Add(0)
        iEnv += 1
        _Environments(iEnv).EnvCatid = "{26618398-09D6-11D1-BA07-080036230602}".ToLower
        _Environments(iEnv).CommandIdxs = New Collections.ObjectModel.Collection(Of Integer)
        _Environments(iEnv).CommandIdxs.Add(0)
        iEnv += 1
        _Environments(iEnv).EnvCatid = "{9CBF2809-FF80-4dbc-98F2-B82DABF3530F}".ToLower
        _Environments(iEnv).CommandIdxs = New Collections.ObjectModel.Collection(Of Integer)
        _Environments(iEnv).CommandIdxs.Add(0)
        iEnv += 1
        _Environments(iEnv).EnvCatid = "{26618395-09D6-11d1-BA07-080036230602}".ToLower
        _Environments(iEnv).CommandIdxs = New Collections.ObjectModel.Collection(Of Integer)
        _Environments(iEnv).CommandIdxs.Add(0)
        iEnv += 1
        _Environments(iEnv).EnvCatid = "{07F05BA4-18CD-4B87-8E2F-49864E71B41F}".ToLower
        _Environments(iEnv).CommandIdxs = New Collections.ObjectModel.Collection(Of Integer)
        _Environments(iEnv).CommandIdxs.Add(0)
        iEnv += 1

        ' Comparison binds tighter than And, so this is True only when no text or language error
        ' occurred and the commands are unlocked. For example, a missing key with an unlocked host
        ' gives False.
        _IsInitialized = FoundError = False And _CommandsUnlocked = True
        Return _IsInitialized
    End Function
    Public Function TerminateTool() As Boolean Implements IPBUTool.TerminateTool
        Dim FoundError As Boolean
        ' Saves user option changes only when options exist, and InitializeToolEx creates none
        ' without a global path.
        If ToolOptions IsNot Nothing Then ToolOptions.SaveMyUserChanges()

        _CommandTexts = Nothing
        _CommandDescriptions = Nothing
        _CommandGroups = Nothing
        _CommandIcons = Nothing
        _CommandStyles = Nothing
        For i = 0 To _Environments.Length - 1
            _Environments(i).CommandIdxs = Nothing
        Next
        _Environments = Nothing
        _Nls = Nothing
        _SEApplication = Nothing
        ' The next StartCommand creates a fresh ToolCommands instance.
        _MyCommand = Nothing

        Return FoundError
    End Function
    Public Function GetCommandCount() As Integer Implements IPBUTool.GetCommandCount
        ' Before initialisation the array has one empty slot, so this returns 1; after
        ' TerminateTool it returns 0.
        If _CommandTexts Is Nothing Then
            Return 0
        Else
            Return _CommandTexts.Length
        End If
    End Function
    Public Function GetCommandText(i As Short) As String Implements IPBUTool.GetCommandText
        Return _CommandTexts(i)
    End Function
    ''' <summary>
    ''' Returns the tooltip text, while GetCommandStatusBar returns the description text.
    ''' </summary>
    Public Function GetCommandDescription(i As Short) As String Implements IPBUTool.GetCommandDescription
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
    ''' <summary>
    ''' Help context ids are the command index plus one, so command 0 uses context 1.
    ''' </summary>
    Public Function GetHelpContext(i As Short) As Integer Implements IPBUTool.GetHelpContext
        Return i + 1
    End Function
    Public Function GetHelpFile(i As Short) As String Implements IPBUTool.GetHelpFile
        Return _HelpFile
    End Function
    Public Sub SetHelpFile(HelpFile As String) Implements IPBUTool.SetHelpFile
        _HelpFile = HelpFile
    End Sub
    Public Sub StartCommand(CmdIndex As Short, ByRef SEDocument As Object) Implements IPBUTool.StartCommand
        If _CommandsUnlocked = False Then Exit Sub
        ' Indexes at or above the command count are ignored.
        If CmdIndex >= _MY_TOOL_COMMAND_COUNT Then Exit Sub
        If SEDocument Is Nothing Then
            MsgBox("Keine Referenz auf SE Dokument")
            Exit Sub
        End If

        ' The handler is created once and then reused. Its StartCommand creates no host command
        ' when no application is set.
        If _MyCommand Is Nothing Then _MyCommand = New ToolCommands
        _MyCommand.StartCommand(CmdIndex)
    End Sub
    Public Function GetUpdatedUICommand(ByVal i As Short) As Integer Implements IPBUTool.GetUpdatedUICommand
        If _CommandsUnlocked = True Then Return 1 Else Return 0
    End Function
    ''' <summary>
    ''' Compares the lower-cased argument with the stored ids and returns the stored collection of
    ''' the first match, or Nothing when none matches. The collection is returned by reference, so a
    ''' caller that changes it changes the tool's mapping.
    ''' </summary>
    Public Function GetEnvironmentCommands(EnvCatid As String) As Collections.ObjectModel.Collection(Of Integer) Implements IPBUTool.GetEnvironmentCommands
        Dim EnvIdx As Integer
        GetEnvironmentCommands = Nothing
        For EnvIdx = 0 To _Environments.Length - 1
            If EnvCatid.ToLower = _Environments(EnvIdx).EnvCatid Then
                GetEnvironmentCommands = _Environments(EnvIdx).CommandIdxs
                Exit For
            End If
        Next
    End Function
    Private Sub GetAppVersion(Application As SolidEdgeFramework_VALRETIA.Application)

        Dim Version() As String = Application.Version.Split(CType(".", Char))
        _SolidEdgeVersion = -1
        _SolidEdgeMPack = -1
        If Application Is Nothing = False Then
            If Version.Length >= 0 Then _SolidEdgeVersion = CInt(Version(0))
            If Version.Length >= 3 Then _SolidEdgeMPack = CInt(Version(2))
        End If

    End Sub
    ''' <summary>
    ''' Compares only the first dot-separated field with TestVersion, and returns False for a
    ''' TestVersion of 0 or a missing application. For example, "226.4" checked against 226 gives
    ''' True, while "227.0" gives False.
    ''' </summary>
    Private Function CheckSEVersion(Application As SolidEdgeFramework_VALRETIA.Application, TestVersion As Integer) As Boolean
        Dim ApplVersion() As String
        Dim iVersion As Integer
        CheckSEVersion = False
        If TestVersion = 0 Then Exit Function
        If Application Is Nothing Then
            CheckSEVersion = False
        Else
            ApplVersion = Application.Version.Split(CType(".", Char))
            iVersion = CInt(ApplVersion(0))
            If iVersion = TestVersion Then
                CheckSEVersion = True
            End If
        End If

    End Function
    ''' <summary>
    ''' Unlike the VALRETIAToolInfo version, this falls back to en-US without a message and returns
    ''' whatever culture NLS then reports.
    ''' </summary>
    Private Function SetMyLanguage(Culture As String) As String
        _Nls.LangFilePath = ""
        _Nls.AppName = "DimEd"
        _Nls.LangFilePath = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
        _Nls.Language = Culture
        If _Nls.LastError <> "" Then
            ' The fallback's own error is not checked. Whatever culture NLS then reports is
            ' returned, and InitializeToolEx treats an empty result as an error.
            _Nls.Language = "en-US"    ' standard to english
        End If
        Return _Nls.Language
    End Function
    ''' <summary>
    ''' Codes 1 to 3 get a specific message. Any other nonzero code shows an empty message box but
    ''' still sets FoundError, and code 0 does nothing.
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
            MsgBox(ErrorText, MsgBoxStyle.Exclamation, "DimEd")
            FoundError = True
        End If
    End Sub

End Class

' Builds a menu tool for a host application from a global configuration: a fixed set of command
' entries and the environments where each appears. InitializeToolEx must run first. It loads the
' options and language texts, fills parallel per-command arrays, checks each command's macro
' target, and groups command indexes by environment category ID. The Get* interface methods then
' read those arrays by command index, and TerminateTool saves user changes and releases them.
' ToolGlobalProperties supplies the configured command IDs, macros and environment strings, and
' turns each environment string into category ID plus command indexes.
Option Strict On
Option Explicit On
Imports System.ComponentModel
Imports VALRETIA.SolidEdge.Basic
Imports VALRETIATool
Public Class VALRETIATool
    Implements VALRETIAToolInterfaces1.IPBUTool
    ''' <summary>
    ''' Set by InitializeToolEx only when no language-file error was found and the version check
    ''' passed; TerminateTool resets it.
    ''' </summary>
    Private _IsInitialized As Boolean = False
    ''' <summary>
    ''' Gates GetUpdatedUICommand and StartCommand; false when the host version check fails.
    ''' </summary>
    Private _CommandsUnlocked As Boolean = False
    Private _HelpFile As String = ""

    ''' <summary>
    ''' These arrays run parallel: slot i belongs to ListCommandID(i), and ListCommandMacros(i) is
    ''' paired with it by position.
    ''' </summary>
    Private m_CommandTexts As String()
    Private m_CommandToolTips As String()
    Private m_CommandStatusTexts As String()
    Private m_CommandGroups As String()
    Private m_CommandIcons As String()
    Private m_CommandStyles As Integer()
    Private m_CommandEnabled As Boolean()
    Private m_Environments As EnvCommand()

    Private m_SEApplication As SolidEdgeFramework_VALRETIA.Application
    Private m_Nls As VALRETIA.Framework.Text.NLS
    Private m_culture As String
    ''' <summary>
    ''' Shared, so every instance sees the options created by the most recent InitializeToolEx call.
    ''' </summary>
    Private Shared m_ToolOptions As MyProgramOptions
    Private SE_Teamcenter As Object

    Friend Shared ReadOnly Property ToolOptions As MyProgramOptions
        Get
            Return m_ToolOptions
        End Get
    End Property

    Public Function InitializeTool(ByVal Language As String, ByRef SEApplication As Object) As Boolean Implements VALRETIAToolInterfaces1.IPBUTool.InitializeTool
        Return InitializeToolEx(Language, SEApplication, "")
    End Function

    Public Function InitializeToolEx(ByVal Language As String, ByRef SEAppl As Object, ByVal GlobalPath As String) As Boolean _
    Implements VALRETIAToolInterfaces1.IPBUTool.InitializeToolEx
        Dim RC As Integer
        Dim EngageCatID As Guid
        Dim FoundLangFileError As Boolean = False
        ' Used as the message box title.
        Dim aCreator As String : aCreator = "MacRun"
        Try
            ' A failed cast is swallowed, leaving m_SEApplication Nothing, which then unlocks
            ' commands without a version check.
            m_SEApplication = CType(SEAppl, SolidEdgeFramework_VALRETIA.Application)
        Catch ex As Exception
        End Try
        If m_SEApplication Is Nothing Then
            _CommandsUnlocked = True
        Else
            _CommandsUnlocked = CheckSEVersion(m_SEApplication, ToolBase.MY_SE_VERSION)
        End If


        'Setup language
        If m_Nls Is Nothing Then m_Nls = New VALRETIA.Framework.Text.NLS
        ' An empty language falls back to the German culture.
        If Language = "" Then
            m_culture = "de-DE"
        Else
            m_culture = Language
        End If
        If SetMyLanguage(m_culture, GlobalPath) = "" Then
            FoundLangFileError = True
        End If
        If GlobalPath = "" Then
            Return False
        ElseIf GlobalPath <> "" Then
            ' The preferences file is looked up under GlobalPath; when it is absent the user is
            ' warned, naming MacRun.xml in that folder.
            m_ToolOptions = New MyProgramOptions(GlobalPath)
            If Not m_ToolOptions.HasGlobalPrefs Then
                MsgBox(m_Nls.GetNLString("MessageText.NoPreferenceFile", RC, New String() {m_ToolOptions.GlobalPath & "\MacRun.xml"}), MsgBoxStyle.Exclamation, aCreator)
            End If
        Else
            If m_SEApplication IsNot Nothing Then
                'nicht beim Start von Solid Edge
                Return False
            End If
        End If

        ' Without global preferences, or with no command ID list, initialization fails before any
        ' arrays are sized.
        If m_ToolOptions.HasGlobalPrefs Then
            If m_ToolOptions.GlobalConfig Is Nothing OrElse _
            m_ToolOptions.GlobalConfig.ListCommandID Is Nothing Then
                Return False
            End If
            If m_ToolOptions.GlobalConfig.ListCommandID.Count > 0 Then
                Dim CountCmd As Integer = m_ToolOptions.GlobalConfig.ListCommandID.Count
                ReDim m_CommandTexts(CountCmd - 1)
                ReDim m_CommandToolTips(CountCmd - 1)
                ReDim m_CommandStatusTexts(CountCmd - 1)
                ReDim m_CommandGroups(CountCmd - 1)
                ReDim m_CommandIcons(CountCmd - 1)
                ReDim m_CommandStyles(CountCmd - 1)
                ReDim m_CommandEnabled(CountCmd - 1)
                ' i advances for every ID, blank or not, so slot i stays matched to macro entry i.
                Dim i As Integer = 0
                For Each strCmdID As String In m_ToolOptions.GlobalConfig.ListCommandID
                    strCmdID = strCmdID.Trim()
                    ' A blank ID keeps its slot disabled with its texts left Nothing, so the
                    ' command count still includes it.
                    If strCmdID = "" Then
                        m_CommandEnabled(i) = False
                        i += 1
                        Continue For
                    End If
                    ' Collects every missing or faulty key for this command so that one message
                    ' per command lists them all.
                    Dim sb As New System.Text.StringBuilder
                    m_CommandTexts(i) = m_Nls.GetNLString(strCmdID & ".CmdText", RC)
                    CollectLangFileError(RC, strCmdID & ".CmdText", sb)
                    m_CommandToolTips(i) = m_Nls.GetNLString(strCmdID & ".CmdToolTip", RC)
                    CollectLangFileError(RC, strCmdID & ".CmdToolTip", sb)
                    m_CommandStatusTexts(i) = m_Nls.GetNLString(strCmdID & ".CmdStatusText", RC)
                    CollectLangFileError(RC, strCmdID & ".CmdStatusText", sb)
                    m_CommandGroups(i) = m_Nls.GetNLString(strCmdID & ".CmdGroup", RC)
                    CollectLangFileError(RC, strCmdID & ".CmdGroup", sb)
                    m_CommandIcons(i) = m_Nls.GetNLString(strCmdID & ".CmdIcon", RC)
                    CollectLangFileError(RC, strCmdID & ".CmdIcon", sb)
                    m_CommandStyles(i) = m_Nls.GetNLInt(strCmdID & ".CmdStyle", RC)
                    CollectLangFileError(RC, strCmdID & ".CmdStyle", sb)
                    If sb.Length > 0 Then
                        MsgBox("Correct errors in language file: " & _
                                        m_Nls.LangFilePath & "\" & _
                                        m_Nls.LangFileName & _
                                        vbCrLf & sb.ToString)
                        FoundLangFileError = True
                    End If
                    Dim aCmd As String() = Nothing
                    ' If there are fewer macro entries than IDs, aCmd stays Nothing and the
                    ' command stays disabled by default.
                    If i < m_ToolOptions.GlobalConfig.ListCommandMacros.Count Then
                        aCmd = m_ToolOptions.GlobalConfig.ListCommandMacros(i).Split(";"c)
                    End If
                    Dim strStatus As String = ""
                    If aCmd IsNot Nothing AndAlso aCmd.Length > 0 Then
                        ' Environment variables are expanded only when the target contains '%',
                        ' e.g. "%windir%\notepad.exe".
                        If aCmd(0).Contains("%") Then
                            aCmd(0) = System.Environment.ExpandEnvironmentVariables(aCmd(0))
                        End If
                        ' Web-style targets are accepted without any existence check; only the
                        ' first field is shown.
                        If aCmd(0).ToLower.StartsWith("www") Or _
                        aCmd(0).ToLower.StartsWith("http:") Or _
                        aCmd(0).ToLower.StartsWith("https:") Then
                            'May be an URL
                            strStatus = aCmd(0)
                            ' The status text gets the tooltip and the target appended on new
                            ' lines.
                            m_CommandStatusTexts(i) &= vbLf & m_CommandToolTips(i) & vbLf & strStatus
                            m_CommandEnabled(i) = True
                        ElseIf System.IO.File.Exists(aCmd(0)) Then
                            strStatus = aCmd(0)
                            If aCmd.Length > 1 Then
                                If aCmd(1).Contains("%") Then
                                    aCmd(1) = System.Environment.ExpandEnvironmentVariables(aCmd(1))
                                End If
                                strStatus &= vbLf & aCmd(1)
                            End If
                            m_CommandStatusTexts(i) &= vbLf & m_CommandToolTips(i) & vbLf & strStatus
                            m_CommandEnabled(i) = True
                        Else
                            ' An unusable target disables the command and appends the raw macro
                            ' entry to its status text as an error marker.
                            m_CommandStatusTexts(i) &= " (Err:" & m_ToolOptions.GlobalConfig.ListCommandMacros(i) & ")"
                            m_CommandEnabled(i) = False
                        End If
                    End If


                    i += 1
                Next
            End If
        Else
            Return False
        End If

        Dim EnvList As New List(Of EnvCommand)
        For Each strEnv As String In m_ToolOptions.GlobalConfig.ListCommandEnv
            ' GetEnvList writes the environment's category GUID into EngageCatID; it is read only
            ' when a list came back, which is also when it was set.
            Dim listCI As List(Of Integer) = m_ToolOptions.GlobalConfig.GetEnvList(strEnv, EngageCatID)
            If listCI IsNot Nothing Then
                Dim ec As New EnvCommand
                ec.CmdDefinition = strEnv
                ' Format "B" gives the braced, hyphenated GUID, lowercased so
                ' GetEnvironmentCommands can compare against a lowercased argument.
                ec.EnvCatid = EngageCatID.ToString("B").ToLower
                ec.CommandIdxs = listCI
                EnvList.Add(ec)
            End If
        Next
        m_Environments = EnvList.ToArray
        ' Not binds tighter than And, so this is (no language error) And (commands unlocked).
        _IsInitialized = Not FoundLangFileError And _CommandsUnlocked
        Return _IsInitialized
    End Function

    ''' <summary>
    ''' One entry per valid environment string: the raw definition, its lowercased braced category
    ''' ID, and the command indexes shown there.
    ''' </summary>
    Private Class EnvCommand
        Friend CmdDefinition As String
        Friend EnvCatid As String
        Friend CommandIdxs As List(Of Integer)
    End Class

    Public Function TerminateTool() As Boolean Implements VALRETIAToolInterfaces1.IPBUTool.TerminateTool
        ' User changes are persisted before the state is cleared; after this the Get* methods have
        ' no arrays to read until InitializeToolEx runs again.
        m_ToolOptions.SaveMyUserChanges()
        m_CommandTexts = Nothing
        m_CommandToolTips = Nothing
        m_CommandStatusTexts = Nothing
        m_CommandGroups = Nothing
        m_CommandIcons = Nothing
        m_CommandStyles = Nothing
        For i As Integer = 0 To m_Environments.Length - 1
            m_Environments(i).CommandIdxs = Nothing
        Next
        m_Environments = Nothing
        m_Nls = Nothing
        m_SEApplication = Nothing
        _IsInitialized = False
        Return True
    End Function

    Public Function GetCommandCount() As Integer Implements VALRETIAToolInterfaces1.IPBUTool.GetCommandCount
        ' Returns 0 before initialization, or when the ID list was empty, since the arrays are
        ' then never sized.
        If m_CommandTexts Is Nothing Then
            Return 0
        Else
            Return m_CommandTexts.Length
        End If
    End Function

    Public Function GetCommandText(ByVal i As Short) As String Implements VALRETIAToolInterfaces1.IPBUTool.GetCommandText
        Return m_CommandTexts(i)
    End Function

    Public Function GetCommandDescription(ByVal i As Short) As String Implements VALRETIAToolInterfaces1.IPBUTool.GetCommandDescription
        Return m_CommandToolTips(i)
    End Function

    Public Function GetCommandStatusBar(ByVal i As Short) As String Implements VALRETIAToolInterfaces1.IPBUTool.GetCommandStatusBar
        Return m_CommandStatusTexts(i)
    End Function

    Public Function GetCommandGroup(ByVal i As Short) As String Implements VALRETIAToolInterfaces1.IPBUTool.GetCommandGroup
        Return m_CommandGroups(i)
    End Function

    Public Function GetCommandIconFile(ByVal i As Short) As String Implements VALRETIAToolInterfaces1.IPBUTool.GetCommandIconFile
        Return m_CommandIcons(i)
    End Function

    Public Function GetCommandStyle(ByVal i As Short) As Integer Implements VALRETIAToolInterfaces1.IPBUTool.GetCommandStyle
        Return m_CommandStyles(i)
    End Function
    ''' <summary>
    ''' Help contexts are 1-based: command index 0 maps to context 1.
    ''' </summary>
    Public Function GetHelpContext(ByVal i As Short) As Integer _
    Implements VALRETIAToolInterfaces1.IPBUTool.GetHelpContext
        Return i + 1
    End Function
    Public Function GetHelpFile(ByVal i As Short) As String _
    Implements VALRETIAToolInterfaces1.IPBUTool.GetHelpFile
        Return _HelpFile
    End Function
    Public Sub SetHelpFile(ByVal HelpFile As String) _
    Implements VALRETIAToolInterfaces1.IPBUTool.SetHelpFile
        _HelpFile = HelpFile
    End Sub

    ''MENU
    Public Sub StartCommand(ByVal CmdIndex As Short, ByRef SEDocument As Object) Implements VALRETIAToolInterfaces1.IPBUTool.StartCommand
        If _CommandsUnlocked Then
            MsgBox("Oops ,this should not happen!!")
        Else
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' The enabled flag per slot comes from the macro check in InitializeToolEx; when commands are
    ''' locked, every index reports Disable.
    ''' </summary>
    Public Function GetUpdatedUICommand(ByVal i As Short) As Integer Implements VALRETIAToolInterfaces1.IPBUTool.GetUpdatedUICommand
        If _CommandsUnlocked Then
            If m_CommandEnabled(i) Then
                Return VALRETIAToolInterfaces1.CommandEnable.Enable
            Else
                Return VALRETIAToolInterfaces1.CommandEnable.Disable
            End If
        Else
            Return VALRETIAToolInterfaces1.CommandEnable.Disable
        End If
    End Function
    ''' <summary>
    ''' Returns Nothing when no environment matches. A match with no index list gives an empty
    ''' collection; otherwise the result holds a copy of the stored indexes.
    ''' </summary>
    Public Function GetEnvironmentCommands(ByVal EnvCatid As String) As System.Collections.ObjectModel.Collection(Of Integer) Implements VALRETIAToolInterfaces1.IPBUTool.GetEnvironmentCommands
        Dim l As System.Collections.ObjectModel.Collection(Of Integer) = Nothing
        For i As Integer = 0 To m_Environments.Length - 1
            If EnvCatid.ToLower = m_Environments(i).EnvCatid Then
                l = New System.Collections.ObjectModel.Collection(Of Integer)
                If m_Environments(i).CommandIdxs Is Nothing Then Exit For
                For Each ci As Integer In m_Environments(i).CommandIdxs
                    l.Add(ci)
                Next
                Exit For
            End If
        Next
        Return l
    End Function

    ''' <summary>
    ''' A TestVersion of 0 accepts any host version. Otherwise only the major part counts: a version
    ''' string "19.00.1234" gives Ver(0) = "19", which must equal TestVersion.
    ''' </summary>
    Private Function CheckSEVersion(ByVal Application As SolidEdgeFramework_VALRETIA.Application, ByVal TestVersion As Integer) As Boolean
        Dim TestIsOk As Boolean = False
        If Not TestVersion = 0 Then
            If Application Is Nothing Then
                TestIsOk = False
            Else
                Dim Ver() As String = Application.Version.Split(CChar("."))
                TestIsOk = CInt(Ver(0)) = TestVersion
            End If
        Else
            TestIsOk = True
        End If

        Return TestIsOk
    End Function

    ''' <summary>
    ''' Points the language source at a folder resolved from the install directory and GlobPath.
    ''' After the existence check, a non-empty LastError switches the language to de-DE, and the
    ''' language in effect is returned.
    ''' </summary>
    Private Function SetMyLanguage(ByVal Culture As String, ByVal GlobPath As String) As String
        m_Nls.LangFilePath = ""
        m_Nls.AppName = "MacRun"
        m_Nls.LangFilePath = ToolBase.GetLanguageSourceGlobal(My.Application.Info.DirectoryPath, GlobPath)
        m_Nls.Language = Culture
        Call ToolBase.LanguageFileExists(m_Nls)

        If m_Nls.LastError <> "" Then
            m_Nls.Language = "de-DE"
        End If
        Return m_Nls.Language
    End Function

    ''' <summary>
    ''' Shows each lookup error at once in its own message box and raises the caller's flag. Return
    ''' codes 1, 2 and 3 mean a missing key, a substitution error and a value error.
    ''' </summary>
    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)
        Dim msgText As String = ""

        If RC <> 0 Then
            If RC = 1 Then
                msgText = "Key: " & Tip & " not found"
            ElseIf RC = 2 Then
                msgText = "Substitute error: " & Tip
            ElseIf RC = 3 Then
                msgText = "Value error: " & Tip
            End If
            MsgBox(msgText, vbExclamation, "MacRun")
            FoundError = True
        End If

    End Sub
    ''' <summary>
    ''' Accumulates errors instead of showing them, one line per code 1 to 3; a zero code adds
    ''' nothing, so an empty builder means every lookup succeeded.
    ''' </summary>
    Private Sub CollectLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundMessage As System.Text.StringBuilder)
        If RC <> 0 Then
            If RC = 1 Then
                FoundMessage.AppendLine("Key: " & Tip & " not found")
            ElseIf RC = 2 Then
                FoundMessage.AppendLine("Substitute error: " & Tip)
            ElseIf RC = 3 Then
                FoundMessage.AppendLine("Value error: " & Tip)
            End If

        End If

    End Sub
End Class

''' <summary>
''' Holds the configurable lists; the ComponentModel attributes set how a property grid groups,
''' names and describes them.
''' </summary>
Public Class ToolGlobalProperties

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Maps the environment names allowed in ListCommandEnv to category GUIDs; lookups use the
    ''' default case-sensitive string comparison.
    ''' </summary>
    Private AllowedEnvList As New Dictionary(Of String, Guid) From {{"SEPart", CategoryIDs.SEPart}, _
                                                                    {"SESheetMetal", CategoryIDs.SESheetMetal}, _
                                                                    {"SEAssembly", CategoryIDs.SEAssembly}, _
                                                                    {"SESynchPart", CategoryIDs.SESynchPart}, _
                                                                    {"SESynchSheetMetal", CategoryIDs.SESynchSheetMetal}, _
                                                                    {"SESketch", CategoryIDs.SESketch}, _
                                                                    {"SESketch3D", CategoryIDs.SESketch3D}, _
                                                                    {"SEDraft", CategoryIDs.SEDraft}, _
                                                                    {"SEDrawingViewEdit", CategoryIDs.SEDrawingViewEdit}, _
                                                                    {"SE2DModel", CategoryIDs.SE2dModel}, _
                                                                    {"SEEditBlockView", CategoryIDs.EditBlockView}, _
                                                                    {"SEApplication", CategoryIDs.SEApplication}}
    <CategoryAttribute("MacroTool"), _
    DescriptionAttribute("Command ID List"), _
    DisplayNameAttribute("ListCommandIDs")> _
        Public Property ListCommandID As List(Of String) = New List(Of String) From {"Cmd1", "Cmd2"}

    ''' <summary>
    ''' Entries pair by position with ListCommandID; each is "target;argument", with the argument
    ''' optional.
    ''' </summary>
    <CategoryAttribute("MacroTool"), _
    DescriptionAttribute("Command Macro List"), _
    DisplayNameAttribute("ListCommandMacros")> _
        Public Property ListCommandMacros As List(Of String) = _
            New List(Of String) From {"C:\Windows\System32\notepad.exe", _
                                       "C:\Windows\System32\calc.exe"}

    ''' <summary>
    ''' Each entry is an environment name followed by comma-separated command IDs.
    ''' </summary>
    <CategoryAttribute("MacroTool"), _
     DescriptionAttribute("Command Environment List"), _
     DisplayNameAttribute("ListCommandEnvironments")> _
    Public Property ListCommandEnv As List(Of String) = _
        New List(Of String) From {"SEDraft,Cmd1,Cmd2", _
                                    "SEPart,Cmd2", _
                                    "SEAssembly,Cmd1"}

    ''' <summary>
    ''' Splits an entry on commas and resolves each ID to its index in ListCommandID. With the
    ''' defaults, "SEDraft,Cmd1,Cmd2" gives Env = the SEDraft GUID and {0, 1}, and "SEPart,Cmd2"
    ''' gives {1}. Unknown IDs are skipped. A lone name, or a name not in AllowedEnvList, returns
    ''' Nothing.
    ''' </summary>
    Friend Function GetEnvList(ByVal OptString As String, ByRef Env As Guid) As List(Of Integer)
        Dim aRC As List(Of Integer) = Nothing
        Dim aList As String() = OptString.Split(","c)
        If aList.Length > 1 AndAlso _
        AllowedEnvList.TryGetValue(aList(0).Trim, Env) Then
            aRC = New List(Of Integer)
            For i As Integer = 1 To aList.Length - 1
                Dim cmdIdx As Integer = ListCommandID.IndexOf(aList(i).Trim)
                If cmdIdx >= 0 Then
                    aRC.Add(cmdIdx)
                End If
            Next
        End If
        Return aRC
    End Function

End Class

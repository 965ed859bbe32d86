' Connects the add-in's loaded tools to the host application's command interface. InitCommands
' must run first. It creates the shared tools object, the language texts and the logger, loads the
' licensed tools and builds the environment table. GenerateEnvironmentCommands later turns that
' table into per-environment command arrays plus the shared m_CommandText list. The handlers
' CallToolCommand, UpdateToolCommand, GetCommandUpdateText and GetHelpURL decode the incoming
' command id with CommandByKey as tool index times 100 plus command index, then forward to the
' matching tool. TerminateCommands shuts down the initialised tools.
Imports System.IO
Imports ToolsAddin.Application
Imports VALRETIA
Imports log4net


''' <summary>
''' Module-level fields hold the state that every handler shares; they stay Nothing or empty until
''' InitCommands has filled them.
''' </summary>
Friend Module Commands

    '======================================================================
#Region "VALRETIA Standard Definitionen" '=================================================
    ''' <summary>
    ''' Prefix of every command name built in GenerateEnvironmentCommands, followed by the tool's
    ''' short name and the two-digit command index.
    ''' </summary>
    Private Const ADDIN_CMD_NAME As String = "VALRETIA_TOOLS"
    Private Const HELP_FILE_NAME As String = "ReleaseInfo"
    Private Const HELP_URL_BASE As String = ""
    ''' <summary>
    ''' Fallback icon, relative to the add-in folder, used by GetIconPath when neither the Images
    ''' folder nor the program folder holds the requested icon.
    ''' </summary>
    Private Const DEFAULT_ICON As String = "\Images\Wolke.png"

    '------------------------------------------------------------------------------
    Friend m_AddinTools As SEAddinTools

    '------------------------------------------------------------------------------
    Friend m_NLS As VALRETIA.Framework.Text.NLS
    Friend AddinName As String

    '------------------------------------------------------------------------------
    Friend m_ReleasenotesHelpFile As String

    '------------------------------------------------------------------------------


    Friend m_Environments As EnvironmentInfos
    ''' <summary>
    ''' Rebuilt by each GenerateEnvironmentCommands call, with one entry per command in the same
    ''' slot order as the environment's CommandIds and other arrays. Earlier contents are discarded,
    ''' so it only describes the last environment generated.
    ''' </summary>
    Friend m_CommandText() As String
    ''' <summary>
    ''' Set to True unconditionally in InitCommands.
    ''' </summary>
    Friend m_UseHTMLHelp As Boolean

#End Region '=========================================================================

#Region "Generic definitionen" '=================================================

    '------------------------------------------------------------------------------
    Private logger As ILog
#End Region

#Region "Version specific definitions" '=========================================

    '------------------------------------------------------------------------------
    Friend Sub GetMyEnvironments(ByRef myEnvironments As EnvironmentInfos)
        'Die GUID's in Kleinschreibung.

        myEnvironments = New EnvironmentInfos
        ' Each name is registered with its GUID in lower case; GenerateEnvironmentCommands looks
        ' an environment up by the exact string it receives.
        With myEnvironments
            'ein Objekt
            .AddEnvironment("Application", "{26618394-09D6-11d1-BA07-080036230602}".ToLower)
            .AddEnvironment("Part", "{26618396-09D6-11d1-BA07-080036230602}".ToLower)
            .AddEnvironment("Sync Part", "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}".ToLower)
            .AddEnvironment("Assembly", "{26618395-09D6-11d1-BA07-080036230602}".ToLower)
            .AddEnvironment("Sync Assembly", "{2C3C2A72-3A4A-471d-98B5-E3A8CFA4A2BF}".ToLower)
            .AddEnvironment("SheetMetal", "{26618398-09D6-11D1-BA07-080036230602}".ToLower)
            .AddEnvironment("Sync SheetMetal", "{9CBF2809-FF80-4dbc-98F2-B82DABF3530F}".ToLower)
            .AddEnvironment("Sketch", "{0DDABC90-125E-4cfe-9CB7-DC97FB74CCF4}".ToLower)
            .AddEnvironment("3DSketch", "{07F05BA4-18CD-4B87-8E2F-49864E71B41F}".ToLower)
            .AddEnvironment("Draft", "{08244193-B78D-11D2-9216-00C04F79BE98}".ToLower)
            .AddEnvironment("Drawing View Edit", "{8DBC3B5F-02D6-4241-BE96-B12EAF83FAE6}".ToLower)
            .AddEnvironment("2D Model", "{F6031120-7D99-48a7-95FC-EEE8038D7996}".ToLower)
            .AddEnvironment("Edit Block View", "{892A1CDA-12AE-4619-BB69-C5156C929832}".ToLower)
            .AddEnvironment("Edit Block InPlace", "{308A1927-CDCE-4b92-B654-241362608CDE}".ToLower)
        End With
    End Sub   'GetMyEnvironments

#End Region

    '------------------------------------------------------------------------------
    'VALRETIA Standard Funktions
    Public Sub InitCommands(ByVal CurrentSeVersion As Integer,
                            ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application,
                            ByVal SEAddin As SolidEdgeFramework_VALRETIA.ISEAddInEx)
        ' The tools object is created first because the language setup, the logging and the help
        ' paths below all read from it; both path calls use the Tools subfolder of the add-in
        ' directory.
        m_AddinTools = New SEAddinTools(True)
        m_AddinTools.SetToolsPath(My.Application.Info.DirectoryPath & "\Tools")
        m_AddinTools.CalculateGlobalPathInfo(My.Application.Info.DirectoryPath & "\Tools")

        ' Texts are loaded from the Languages folder for the culture that the tools object
        ' determined.
        m_NLS = New VALRETIA.Framework.Text.NLS("VALRETIAToolsAddin", m_AddinTools.Culture,
                                           My.Application.Info.DirectoryPath & "\Languages")

        AddinName = My.Application.Info.Title
        ' The logger is only assigned here, so no other member of this module can log before
        ' InitCommands has run.
        logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
        logger.Info("Addin for Solid Edge V" & m_AddinTools.SEMainVersion & " (" & My.Application.Info.Version.ToString & ")")

        If m_AddinTools.TestMode Then logger.Debug(m_AddinTools.CultureResult)
        logger.Info("Using language: " & m_AddinTools.Culture)

        logger.InfoFormat("Use global Preferences path='{0}' ", m_AddinTools.GlobalPreferencesPath)
        logger.InfoFormat("Saved path: '{0}' ", m_AddinTools.SavedGlobalPreferencesPath)

        ' The offline or online suffix is only logged when the global path is missing; when it
        ' exists, OfflineInfo is cleared so the line reads just "Global path exists".
        Dim OfflineInfo As String = IIf(m_AddinTools.GlobalPathIsOffline,
                                        $" and is Offline since {m_AddinTools.OfflineHours} hours",
                                        " and is Online")
        Dim GlobalPathExists As String = IIf(m_AddinTools.GlobalPathExists, "exists", "not found")
        If m_AddinTools.GlobalPathExists Then OfflineInfo = ""
        logger.InfoFormat("Global path {0}{1}", GlobalPathExists, OfflineInfo)

        GetMyEnvironments(m_Environments)
        ' Licenses are read for the main version before the tools are loaded, because
        ' LoadPBUSETools receives them together with the language texts.
        Dim MyLicenses As New VALRETIATools_Licenses
        MyLicenses.ReadAllLicenses(m_AddinTools.SEMainVersion)
        logger.Info(MyLicenses.ToString)
        m_AddinTools.LoadPBUSETools(SEAppl, SEAddin, MyLicenses, True, m_NLS)

        logger.Info("Help file path: " & m_AddinTools.HelpPath)
        logger.Info("HTML Help URL: " & m_AddinTools.HelpURLBase)
        m_UseHTMLHelp = True

        ' Resolved once here; GetReleaseNotesHelp returns an empty string when no matching file
        ' exists.
        m_ReleasenotesHelpFile = GetReleaseNotesHelp(m_AddinTools.HelpPath, m_AddinTools.SetupVersion, m_AddinTools.Culture)

        ' Runs last, after the tools have been loaded.
        m_Environments.SetupEnvironments()

    End Sub 'InitCommands

    ''' <summary>
    ''' Fills the parallel arrays of one environment, indexed by a running command counter, and the
    ''' module's m_CommandText. Returns False and leaves all arrays unchanged when the environment
    ''' key is unknown.
    ''' </summary>
    Public Function GenerateEnvironmentCommands(ByVal CurrentEnvironment As String) As Boolean

        Dim EnvirosContains = m_Environments.ContainsKey(CurrentEnvironment)
        Dim CmdCount As Integer = 0
        If EnvirosContains Then
            Dim MaxEnvirosIndex As Integer
            With m_Environments.Item(CurrentEnvironment)
                ' All arrays are sized from CommandCount, so it must equal the total number of
                ' commands over all groups. A larger total overruns the arrays; a smaller one
                ' leaves trailing Nothing entries. A CommandCount of 0 gives an upper bound of -1,
                ' which makes the arrays empty.
                MaxEnvirosIndex = .CommandCount - 1
                ReDim m_CommandText(MaxEnvirosIndex)
                ReDim .CommandIcons(MaxEnvirosIndex)
                ReDim .CommandStyles(MaxEnvirosIndex)
                ReDim .CommandIds(MaxEnvirosIndex)
                ReDim .SECommandIds(MaxEnvirosIndex)
                ReDim .Buttons(MaxEnvirosIndex)
                ReDim .GroupNames(MaxEnvirosIndex)
                ReDim .CommandHelpFile(MaxEnvirosIndex)
                ReDim .CommandHelpIndex(MaxEnvirosIndex)

                ' Group order, then command order within each group, decides each command's slot.
                ' With two groups of 3 and 2 commands, the second group's commands land in slots 3
                ' and 4.
                For GroupIndex = 0 To .Groups.Count - 1
                    For CommandIndex = 0 To .Groups.Values(GroupIndex).CmdList.Count - 1
                        .GroupNames(CmdCount) = .Groups.Values(GroupIndex).GroupName
                        .CommandIds(CmdCount) = .Groups.Values(GroupIndex).CmdList.Values(CommandIndex).CombinedID
                        ' The host-side id is the same combined id that CommandByKey later
                        ' decodes.
                        .SECommandIds(CmdCount) = .CommandIds(CmdCount)
                        Dim ToolIndex As Integer = .Groups.Values(GroupIndex).CmdList.Values(CommandIndex).ToolID
                        Dim ToolCommandIndex As Short = .Groups.Values(GroupIndex).CmdList.Values(CommandIndex).CommandID
                        ' Name is prefix, short name and a two-digit command index. For short name
                        ' "XY" and command 5 this gives "VALRETIA_TOOLSXY05", then a line feed and
                        ' the caption. Indexes stay at 0..99 because of the key encoding in
                        ' CommandByKey.
                        m_CommandText(CmdCount) = ADDIN_CMD_NAME & m_AddinTools.Item(ToolIndex).ToolShortName &
                                Format(ToolCommandIndex, "00") & vbLf & m_AddinTools.Item(ToolIndex).Commands(ToolCommandIndex)
                        ' A status bar text containing a line feed carries extra segments. Its
                        ' third segment may name an external program whose folder is then searched
                        ' for the icon, and in that case no tooltip is appended.
                        Dim StatusBarText As String = m_AddinTools.Item(ToolIndex).StatusBarTexts(ToolCommandIndex)
                        Dim PossibleMacroPath As String = ""
                        If StatusBarText.Contains(vbLf) Then
                            m_CommandText(CmdCount) &= vbLf & StatusBarText
                            PossibleMacroPath = GetExternalProgramPath(StatusBarText)
                        Else
                            m_CommandText(CmdCount) &= vbLf & StatusBarText
                            m_CommandText(CmdCount) &= vbLf & m_AddinTools.Item(ToolIndex).ToolTipTexts(ToolCommandIndex)
                        End If
                        ' Icon lookup falls back from the add-in Images folder to the program
                        ' folder, then to the default icon.
                        .CommandIcons(CmdCount) = GetIconPath(m_AddinTools.Item(ToolIndex).Icons(ToolCommandIndex), PossibleMacroPath)
                        .CommandStyles(CmdCount) = m_AddinTools.Item(ToolIndex).CommandStyles(ToolCommandIndex)
                        .CommandHelpFile(CmdCount) = m_AddinTools.Item(ToolIndex).ToolHelpFile
                        .CommandHelpIndex(CmdCount) = m_AddinTools.Item(ToolIndex).HelpContexts(ToolCommandIndex)
                        CmdCount += 1
                    Next
                Next

            End With
        End If
        Return EnvirosContains
    End Function 'GenerateEnvironmentCommands

    ''' <summary>
    ''' Only initialised tools are terminated. Each runs inside its own Try, so an exception from
    ''' one tool is caught and the remaining tools are still terminated.
    ''' </summary>
    Public Sub TerminateCommands()

        For ToolIndex = 0 To m_AddinTools.Count - 1
            If m_AddinTools.Values(ToolIndex).IsInitalised Then
                Try
                    If m_AddinTools.TestMode Then logger.Debug("Terminate Tool: " & m_AddinTools.Values(ToolIndex).ToolName)
                    If m_AddinTools.Values(ToolIndex).Tool.TerminateTool() Then
                    End If
                    If m_AddinTools.TestMode Then logger.Debug("Terminated tool finished: " & m_AddinTools.Values(ToolIndex).ToolName)
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub 'TerminateCommands

#Region "Call Tool Command" '=========================================================
    '------------------------------------------------------------------------------
    Public Sub CallToolCommand(ByRef ToolCommandID As Integer, ByRef ActiveDoc As Object)
        Dim ToolIndex As Integer
        Dim ToolCommandIndex As Short
        ' Splits the id; for example 1205 becomes tool 12 and command 5. Ids whose tool index is
        ' not loaded are ignored.
        CommandByKey(ToolCommandID, ToolIndex, ToolCommandIndex)
        If m_AddinTools.ContainsKey(ToolIndex) Then
            Try
                ' Runs inside the Try, so a failure while reading the active document's name is
                ' logged like a failing command instead of propagating.
                logger.Debug("Start Tool " & ToolIndex.ToString & " command " & ToolCommandIndex.ToString & " for " & If(ActiveDoc Is Nothing, "", CType(ActiveDoc, SolidEdgeFramework_VALRETIA.SolidEdgeDocument).Name))
                logger.InfoFormat("Start Tool '{0}' command {1}", m_AddinTools.Item(ToolIndex).ToolName, ToolCommandIndex)
                m_AddinTools.Item(ToolIndex).Tool.StartCommand(ToolCommandIndex, ActiveDoc)
            Catch ex As Exception
                ' Only the two indexes are logged, and the exception is not rethrown.
                logger.ErrorFormat("Error start tool {0} command {1}", ToolIndex, ToolCommandIndex)
            End Try
        End If
    End Sub 'CallToolCommand

#End Region

#Region "Update Tool Command" '=======================================================
    '------------------------------------------------------------------------------
    Public Function UpdateToolCommand(ByRef ToolCommandID As Integer) As Integer
        Dim ToolIndex As Integer
        Dim ToolCommandIndex As Short

        ' Returns the tool's state for the command converted to Integer, or 0 when the decoded
        ' tool index is not loaded.
        CommandByKey(ToolCommandID, ToolIndex, ToolCommandIndex)
        If m_AddinTools.ContainsKey(ToolIndex) Then
            Dim ToolExitFunction = m_AddinTools.Item(ToolIndex).Tool.GetUpdatedUICommand(ToolCommandIndex)
            Return CInt(ToolExitFunction)
        Else
            Return 0
        End If
    End Function 'UpdateToolCommand

    ''' <summary>
    ''' Builds CRLF-separated key=value lines only for texts that differ from the cached ones, and
    ''' writes the new values into the cache so the next call reports only later changes. A changed
    ''' caption and tooltip give "caption=New" and "tooltip=Tip" on two lines. With no changes, or
    ''' when GetCurrentToolTexts returns False, the result is empty.
    ''' </summary>
    Friend Function GetCommandUpdateText(ToolCommandID As Object) As String
        Dim UpdateText As New System.Text.StringBuilder

        Dim ToolIndex As Integer
        Dim ToolCmdIndex As Short
        Dim CommandText As String = ""
        Dim TooltipText As String = ""
        Dim StatusbarText As String = ""
        Dim IconName As String = ""

        CommandByKey(CInt(ToolCommandID), ToolIndex, ToolCmdIndex)
        If m_AddinTools.Item(ToolIndex).GetCurrentToolTexts(ToolCmdIndex, CommandText, TooltipText, StatusbarText, IconName) Then
            If CommandText <> m_AddinTools.Item(ToolIndex).Commands(ToolCmdIndex) Then
                UpdateText.AppendFormat("caption={0}", CommandText)
                m_AddinTools.Item(ToolIndex).Commands(ToolCmdIndex) = CommandText
            End If

            If TooltipText <> m_AddinTools.Item(ToolIndex).ToolTipTexts(ToolCmdIndex) Then
                ' A separator is only added after an earlier entry, so the text never starts with
                ' a line break.
                If UpdateText.Length > 0 Then UpdateText.Append(vbCrLf)
                UpdateText.AppendFormat("tooltip={0}", TooltipText)
                m_AddinTools.Item(ToolIndex).ToolTipTexts(ToolCmdIndex) = TooltipText
            End If

            If StatusbarText <> m_AddinTools.Item(ToolIndex).StatusBarTexts(ToolCmdIndex) Then
                If UpdateText.Length > 0 Then UpdateText.Append(vbCrLf)
                UpdateText.AppendFormat("description={0}", StatusbarText)
                m_AddinTools.Item(ToolIndex).StatusBarTexts(ToolCmdIndex) = StatusbarText
            End If

            'Icons are only updated if not empty to keep the default icon from the 
            'older addin architecture if nothing different is set by the tools
            If IconName <> "" And ' Not existing icon file most be handled.
                    IconName <> m_AddinTools.Item(ToolIndex).Icons(ToolCmdIndex) Then 'It seems to be NOT working to update the icons :-()
                If UpdateText.Length > 0 Then UpdateText.Append(vbCrLf)
                ' The reported image file is the resolved full path, searched without a program
                ' folder. The cache keeps the bare icon name, and the next comparison uses that
                ' name.
                UpdateText.AppendFormat("imagefile={0}", GetIconPath(IconName, ""))
                'focus on 2nd Addin Architecture 
                m_AddinTools.Item(ToolIndex).Icons(ToolCmdIndex) = IconName
            End If

        End If
        Return UpdateText.ToString
    End Function

#End Region

#Region "Info call for dialogs" '====================================================
    ''' <summary>
    ''' Returns the first release-notes file found in HelpPath, trying in turn: version with
    ''' language, version without language, major.0 with language, major.0 without language. For
    ''' version 15.2 and culture de-DE the candidates are ReleaseInfo15.2_de.chm,
    ''' ReleaseInfo15.2.chm, ReleaseInfo15.0_de.chm and ReleaseInfo15.0.chm.
    ''' </summary>
    Friend Function GetReleaseNotesHelp(ByVal HelpPath As String, ByVal ToolsSetupVersion As Version, ByVal CultureName As String) As String
        Dim FileName As String = ""
        Dim HelpFileName As String = ""
        Dim HelpName1 As String = "{0}{1}.{2}_{3}.chm" 'ReleaseInfo15.2_de.chm
        Dim HelpName2 As String = "{0}{1}.{2}.chm"

        Const HELP_FILE_NAME As String = "ReleaseInfo"

        ' Only the language part before the first hyphen is kept; a culture without a hyphen is
        ' used as it is.
        If CultureName.Contains("-") Then
            CultureName = CultureName.Substring(0, CultureName.IndexOf("-"c))
        End If

        If Directory.Exists(HelpPath) Then
            FileName = HELP_FILE_NAME & ToolsSetupVersion.Major & "." & ToolsSetupVersion.Minor & "_" & CultureName & ".chm"
            FileName = String.Format(HelpName1, HELP_FILE_NAME, ToolsSetupVersion.Major, ToolsSetupVersion.Minor, CultureName)
            If File.Exists(Path.Combine(HelpPath, FileName)) Then
                HelpFileName = FileName
            Else
                FileName = String.Format(HelpName2, HELP_FILE_NAME, ToolsSetupVersion.Major, ToolsSetupVersion.Minor)
                If File.Exists(Path.Combine(HelpPath, FileName)) Then
                    HelpFileName = FileName
                Else
                    FileName = String.Format(HelpName1, HELP_FILE_NAME, ToolsSetupVersion.Major, 0, CultureName)
                    If File.Exists(Path.Combine(HelpPath, FileName)) Then
                        HelpFileName = FileName
                    Else
                        FileName = String.Format(HelpName2, HELP_FILE_NAME, ToolsSetupVersion.Major, 0)
                        If File.Exists(Path.Combine(HelpPath, FileName)) Then
                            HelpFileName = FileName
                        End If
                    End If
                End If
            End If

            ' The full path is returned; an empty string means that no candidate matched or that
            ' the folder does not exist.
            If HelpFileName <> "" Then
                Return Path.Combine(HelpPath, HelpFileName)

            Else
                Return ""

            End If
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Decodes the id and asks the tools object for a help URL. Tool indexes of 100 or more, such
    ''' as tool 103 from id 10307, use local help; lower ones get a versioned command help URL.
    ''' Unknown tools yield an empty string.
    ''' </summary>
    Friend Function GetHelpURL(ByVal ToolCommandID As Integer) As String
        Dim ToolIndex As Integer
        Dim ToolCommandIndex As Short
        Dim HelpFileName As String = ""

        CommandByKey(ToolCommandID, ToolIndex, ToolCommandIndex)

        If m_AddinTools.ContainsKey(ToolIndex) Then
            Dim ToolShortName As String = m_AddinTools.Item(ToolIndex).ToolShortName
            Dim ToolHelpFile As String = m_AddinTools.Item(ToolIndex).ToolHelpFile
            Dim IsLocalHelp As Boolean = ToolIndex >= 100
            ' AsmVersionNumber must be a parsable version string, otherwise the Version
            ' constructor throws. Only its Build part is passed on, for example 7 for 2.1.7.0.
            Dim ToolVersion As New Version(m_AddinTools.Item(ToolIndex).AsmVersionNumber)
            Dim HelpFunction As String = ""
            ' A function suffix is only built when the tool has more than one help context;
            ' context 3 gives "function3".
            If m_AddinTools.Item(ToolIndex).HelpContexts.Count > 1 Then
                HelpFunction = "function" & m_AddinTools.Item(ToolIndex).HelpContexts(ToolCommandIndex).ToString
            End If
            Dim HelpURL As String = ""
            If IsLocalHelp Then
                HelpURL = m_AddinTools.GetLocalHelpURL(ToolShortName, ToolHelpFile)
            Else
                HelpURL = m_AddinTools.GetCommandHelpURL(ToolShortName, ToolHelpFile, ToolVersion.Build, HelpFunction, HelpFileName)
                logger.DebugFormat("Help for {0} Ver={1}, Funct={2} >>> {3}", ToolShortName, ToolVersion, HelpFunction, HelpURL)
            End If
            Return HelpURL
        Else
            Return ""
        End If
    End Function

#End Region


    ''' <summary>
    ''' Reverses the id encoding with integer division and remainder by 100, so 1205 gives tool 12,
    ''' command 5. Command indexes above 99 cannot be represented.
    ''' </summary>
    Private Sub CommandByKey(Key As Integer, ByRef ToolIndex As Integer, ByRef ToolCommandIndex As Short)
        ToolIndex = Key \ 100
        ToolCommandIndex = CShort(Key Mod 100)
    End Sub
    ''' <summary>
    ''' Search order is the add-in's Images folder, then the given program folder, then
    ''' DEFAULT_ICON. With an empty MacroPath, Path.Combine returns the bare name, so the second
    ''' check is resolved against the current working directory.
    ''' </summary>
    Private Function GetIconPath(ByVal IconName As String, ByVal MacroPath As String) As String
        Dim AddinPath = My.Application.Info.DirectoryPath
        Dim IconPath As String
        IconPath = AddinPath & "\Images\" & IconName
        If Not My.Computer.FileSystem.FileExists(IconPath) Then
            IconPath = Path.Combine(MacroPath, IconName)
            If Not My.Computer.FileSystem.FileExists(IconPath) Then
                IconPath = AddinPath & DEFAULT_ICON
            End If
        End If
        Return IconPath
    End Function

    ''' <summary>
    ''' Splits on line feeds and treats the third segment as a program path. It returns that path's
    ''' folder if the folder exists, otherwise an empty string. For the segments "caption", "hint"
    ''' and "\Tools\Run.exe", the result is "\Tools" when that folder is present.
    ''' </summary>
    Private Function GetExternalProgramPath(ByVal StatusBarText As String) As String
        Dim SBTextSplit() As String = StatusBarText.Split(vbLf)
        Dim MacroPath As String

        If SBTextSplit.Count >= 3 Then
            'ProgPath
            MacroPath = Path.GetDirectoryName(SBTextSplit(2))
            If Directory.Exists(MacroPath) Then
                Return MacroPath
            End If
        End If
        Return ""
    End Function

End Module

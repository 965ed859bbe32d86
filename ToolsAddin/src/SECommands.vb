' Holds the global state and entry points that connect the loaded tools to the host application's
' command UI. InitCommands must run first: it picks a base URL, loads the tools, language texts
' and licenses, defines the known environments and fills them with commands.
' GenerateEnvironmentCommands then flattens one environment's groups into parallel arrays of
' texts, icons, styles and help data. CallToolCommand, UpdateToolCommand and GetCommandUpdateText
' split a command ID into a tool key and a command index with CommandByKey to reach the right
' tool. TerminateCommands shuts down each initialized tool.
Imports VALRETIA.Framework
Imports VALRETIA.Framework.Text


Module SECommands
    Dim _Logger As log4net.ILog
    Private Const ADDIN_CMD_NAME = "VALRETIA_TOOLS"
    Private Const DEFAULT_ICON = "\Images\Wolke.png"
    ''' <summary>
    ''' Global tools collection
    ''' </summary>
    ''' <remarks></remarks>
    Friend MyAddinTools As SEAddinTools
    ''' <summary>
    ''' Global NLS collection for the add-in
    ''' </summary>
    ''' <remarks></remarks>
    Friend MyNLS As NLS

    Friend AddinName As String
    Friend UseHTMLHelp As Boolean
    Friend ReleasenotesHelpFile As String

    Friend MyEnvironments As EnvironmentInfos

    Private _TestMode As Boolean = False

    ''' <summary>
    ''' Rebuilt on every GenerateEnvironmentCommands call, so it holds only the texts of the
    ''' environment generated most recently.
    ''' </summary>
    Friend MyCommandText() As String


    ''' <summary>
    ''' Generates one contextmenu using the command of one solidedge environment.
    ''' </summary>
    ''' <param name="currentEnvironment"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GenerateEnvironmentCommands(currentEnvironment As String) As Boolean
        Dim CommandIndex As Integer

        If MyEnvironments.ContainsKey(currentEnvironment) Then
            Dim myEnvironmentInfo As EnvironmentInfo = MyEnvironments.Item(currentEnvironment)


            ' All arrays get the same upper bound, so one index refers to the same command in
            ' each. With zero commands the bound is -1 and the arrays are empty.
            Dim cmdCount As Integer = myEnvironmentInfo.CommandCount - 1
            ReDim MyCommandText(cmdCount)
            ReDim myEnvironmentInfo.CommandIcons(cmdCount)
            ReDim myEnvironmentInfo.CommandStyles(cmdCount)
            ReDim myEnvironmentInfo.CommandIds(cmdCount)
            ReDim myEnvironmentInfo.SECommandIds(cmdCount)
            ReDim myEnvironmentInfo.Buttons(cmdCount)
            ReDim myEnvironmentInfo.GroupNames(cmdCount)
            ReDim myEnvironmentInfo.CommandHelpFile(cmdCount)
            ReDim myEnvironmentInfo.CommandHelpIndex(cmdCount)


            ' Groups are walked in sorted key order, and commands within each group likewise, so
            ' CommandIndex gives one flat order across all groups.
            CommandIndex = 0
            For g = 0 To myEnvironmentInfo.Groups.Count - 1
                For iCmd = 0 To myEnvironmentInfo.Groups.Values(g).CmdList.Count - 1
                    myEnvironmentInfo.GroupNames(CommandIndex) = myEnvironmentInfo.Groups.Values(g).GroupName
                    myEnvironmentInfo.CommandIds(CommandIndex) = myEnvironmentInfo.Groups.Values(g).CmdList.Values(iCmd).CombinedID
                    myEnvironmentInfo.SECommandIds(CommandIndex) = myEnvironmentInfo.CommandIds(CommandIndex)

                    Dim toolID As Integer = myEnvironmentInfo.Groups.Values(g).CmdList.Values(iCmd).ToolID
                    Dim CommandKey As Short = myEnvironmentInfo.Groups.Values(g).CmdList.Values(iCmd).CommandID
                    'Textinfos
                    MyCommandText(CommandIndex) = ADDIN_CMD_NAME & MyAddinTools.Item(toolID).SEToolInfo.ToolShortName & Format(CommandKey, "00") & vbLf _
                            & MyAddinTools.Item(toolID).Commands.Item(CommandKey)
                    Dim strDes As String = MyAddinTools.Item(toolID).StatusBarTexts.Item(CommandKey)
                    Dim ExtToolPath As String = ""
                    ' A status bar text that contains a line feed is taken to carry an external
                    ' program path. It is appended whole with no tooltip, and the folder of its
                    ' third line becomes a second place to look for the icon.
                    If strDes.Contains(vbLf) Then
                        'External program path inside
                        MyCommandText(CommandIndex) += vbLf & strDes
                        ExtToolPath = GetExternalProgramPath(strDes)
                    Else
                        MyCommandText(CommandIndex) += vbLf & strDes
                        MyCommandText(CommandIndex) += vbLf & MyAddinTools.Item(toolID).ToolTipTexts.Item(CommandKey)
                    End If

                    myEnvironmentInfo.CommandIcons(CommandIndex) = GetIconPath(MyAddinTools.Item(toolID).Icons.Item(CommandKey), ExtToolPath)

                    myEnvironmentInfo.CommandStyles(CommandIndex) = MyAddinTools.Item(toolID).CommandStyles.Item(CommandKey)
                    myEnvironmentInfo.CommandHelpFile(CommandIndex) = MyAddinTools.Item(toolID).ToolHelpFile
                    myEnvironmentInfo.CommandHelpIndex(CommandIndex) = MyAddinTools.Item(toolID).HelpContexts.Item(CommandKey)

                    CommandIndex = CommandIndex + 1
                Next

            Next

            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Initialize all VALRETIA-Tools/Commands and commanmdonbjects of Solid Edge Environments
    ''' </summary>
    ''' <param name="currentSeVersion"></param>
    ''' <param name="SEAppl"></param>
    ''' <param name="SEAddIn"></param>
    ''' <param name="testMode"></param>
    ''' <remarks></remarks>
    Friend Sub InitCommands(currentSeVersion As Integer, SEAppl As SolidEdgeFramework_VALRETIA.Application, SEAddIn As SolidEdgeFramework_VALRETIA.ISEAddInEx,
                   testMode As Boolean)
        ' The order matters: the tools are created before the language texts because NLS takes its
        ' culture from MyAddinTools. Environments are defined before SetupEnvironments runs at the
        ' end.
        _TestMode = testMode
        InternetHelper.GetToolsBaseURL()
        MyAddinTools = New SEAddinTools(My.Application.Info.DirectoryPath & "\Tools", testMode)
        MyNLS = New NLS("SEToolsAddin", MyAddinTools.CultureInfos.Culture,
                        My.Application.Info.DirectoryPath & "\Languages")

        AddinName = My.Application.Info.Title

        _Logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

        _Logger.Info(String.Format("{0} ({1})",
            My.Application.Info.Description,
            My.Application.Info.Version))
        If (_TestMode) Then _Logger.Debug(MyAddinTools.CultureInfos.CultureResult)
        _Logger.Info("Using language: " & MyAddinTools.CultureInfos.Culture)


        MyAddinTools.GlobalPathInfos.Report()
        'Definition of Solid Edge Environments
        MyEnvironments = DefineEnvironments()


        'Tool erzeugen ###############################################################################

        Dim toolLicenseProvider As New ToolLicenseProvider(New LicenseRegistryReader(MyAddinTools.SEVersion),
                                                           Nothing,
                                                           New Version(MyAddinTools.SEMainVersion, 0))
        _Logger.Info(toolLicenseProvider.LicenseSource.ToString)

        ' Tools are loaded, then licensed, then initialized, because SetupEnvironments uses only
        ' tools that are initialized, enabled and licensed.
        MyAddinTools.LoadSETools()
        MyAddinTools.AssignToolLicenses(toolLicenseProvider)
        MyAddinTools.IntializeTools(SEAppl, SEAddIn, True, MyNLS)

        _Logger.Info("Help file path: " & MyAddinTools.ToolHelp.LocalHelpPath)
        _Logger.Info("HTML Help URL: " & MyAddinTools.ToolHelp.BaseHelpPath)
        UseHTMLHelp = True

        ReleasenotesHelpFile = MyAddinTools.ToolHelp.GetReleaseNotesPDFHelp(MyAddinTools.ToolHelp.LocalHelpPath,
                                                                                MyAddinTools.SetupVersion,
                                                                                MyAddinTools.CultureInfos.Culture)

        MyEnvironments.SetupEnvironments(MyAddinTools)
        If (_TestMode) Then MyEnvironments.ReportEnvironments()

    End Sub
    Friend Sub TerminateCommands()
        ' Tools that were never initialized are skipped. An exception from one tool is swallowed,
        ' so the remaining tools are still terminated.
        For indexTool As Integer = 0 To MyAddinTools.Count - 1
            If MyAddinTools.Values(indexTool).IsInitialized Then
                Try
                    If _TestMode Then _Logger.Debug("Terminate Tool: " & MyAddinTools.Values(indexTool).SEToolInfo.ToolName)
                    Dim terminated As Boolean = MyAddinTools.Values(indexTool).Tool.TerminateTool()
                    If _TestMode Then _Logger.Debug("Terminated tool finished: " & MyAddinTools.Values(indexTool).SEToolInfo.ToolName)
                Catch ex As Exception
                    'do nothing
                End Try
            End If

        Next
    End Sub

    '**************************************************
    'Aufruf des ToolCommands
    '**************************************************
    Friend Sub CallToolCommand(ByRef ToolCommandID As Integer, ByRef ActiveDoc As Object)

        Dim toolIndex As Integer
        Dim toolCommandIndex As Short
        ' Example: ID 1203 gives tool key 12 and command 3. An ID whose tool key is not in
        ' MyAddinTools does nothing.
        CommandByKey(ToolCommandID, toolIndex, toolCommandIndex)

        If MyAddinTools.ContainsKey(toolIndex) Then
            Try
                ' The log line names the document only when there is one; the command starts
                ' either way.
                _Logger.Debug("Start Tool " & toolIndex.ToString & " command " & toolCommandIndex.ToString & " for " & TryCast(ActiveDoc, SolidEdgeFramework_VALRETIA.SolidEdgeDocument)?.Name)
                _Logger.InfoFormat("Start Tool '{0}' command {1}", MyAddinTools.Item(toolIndex).SEToolInfo.ToolName, toolCommandIndex)
                MyAddinTools.Item(toolIndex).Tool.StartCommand(toolCommandIndex, ActiveDoc)
            Catch ex As Exception
                ' Errors from the tool are logged without the exception details and are not passed
                ' back to the caller.
                _Logger.ErrorFormat("Error start tool {0} command {1}", toolIndex, toolCommandIndex)
            End Try
        End If

    End Sub
    Friend Function UpdateToolCommand(ByRef ToolCommandID As Integer) As Integer

        Dim toolIndex As Integer
        Dim toolCommandIndex As Short
        Dim UpdateResult As Integer
        CommandByKey(ToolCommandID, toolIndex, toolCommandIndex)

        ' When the tool key is unknown, UpdateResult keeps its default of 0 and that is returned.
        If MyAddinTools.ContainsKey(toolIndex) Then
            UpdateResult = MyAddinTools.Item(toolIndex).Tool.GetUpdatedUICommand(toolCommandIndex)
        End If
        Return UpdateResult
    End Function


    ''' <summary>
    '''  Retuned den/die Command-Updates
    ''' </summary>
    ''' <param name="ToolCommandID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetCommandUpdateText(ToolCommandID As Object) As String
        Dim sbUpdateCommands As New System.Text.StringBuilder
        Dim toolIndex%
        Dim toolCmdIndex As Short
        Dim captionText$ = ""
        Dim tooltipText$ = ""
        Dim statusbarText$ = ""
        Dim newImagePath$ = ""

        CommandByKey(ToolCommandID, toolIndex, toolCmdIndex)
        If MyAddinTools.Item(toolIndex).GetCurrentToolTexts(toolCmdIndex, captionText, tooltipText, statusbarText, newImagePath) Then
            If captionText <> MyAddinTools.Item(toolIndex).Commands.Item(toolCmdIndex) Then
                sbUpdateCommands.AppendFormat("caption={0}", captionText)
                MyAddinTools.Item(toolIndex).Commands.Item(toolCmdIndex) = captionText
            End If
            If tooltipText <> MyAddinTools.Item(toolIndex).ToolTipTexts.Item(toolCmdIndex) Then
                If sbUpdateCommands.Length > 0 Then sbUpdateCommands.Append(vbCrLf)
                sbUpdateCommands.AppendFormat("tooltip={0}", tooltipText)
                MyAddinTools.Item(toolIndex).ToolTipTexts.Item(toolCmdIndex) = tooltipText
            End If
            If statusbarText <> MyAddinTools.Item(toolIndex).StatusBarTexts.Item(toolCmdIndex) Then
                If sbUpdateCommands.Length > 0 Then sbUpdateCommands.Append(vbCrLf)
                sbUpdateCommands.AppendFormat("description={0}", statusbarText)
                MyAddinTools.Item(toolIndex).StatusBarTexts.Item(toolCmdIndex) = statusbarText
            End If
            If newImagePath <> "" And newImagePath <> MyAddinTools.Item(toolIndex).Icons.Item(toolCmdIndex) Then
                If sbUpdateCommands.Length > 0 Then sbUpdateCommands.Append(vbCrLf)
                sbUpdateCommands.AppendFormat("imagefile={0}", GetIconPath(newImagePath, ""))
                MyAddinTools.Item(toolIndex).Icons.Item(toolCmdIndex) = newImagePath
            End If
        End If
        Return sbUpdateCommands.ToString

    End Function

    ''' <summary>
    ''' Example: key 1507 gives toolIndex 15 and toolCommandIndex 7. For a non-negative key the
    ''' command index is always between 0 and 99.
    ''' </summary>
    Friend Sub CommandByKey(key As Integer, ByRef toolIndex As Integer, ByRef toolCommandIndex As Short)
        toolIndex = key \ 100
        toolCommandIndex = key Mod 100
    End Sub

    ''' <summary>
    ''' Looks in the add-in's Images folder first, then in the external program's folder, then falls
    ''' back to the default image. With an empty MacroPath, the second check resolves against the
    ''' current directory.
    ''' </summary>
    Private Function GetIconPath(IconName As String, MacroPath As String) As String
        Dim AppPath$ = My.Application.Info.DirectoryPath
        Dim IconPath$ = AppPath & "\Images\" & IconName

        If Not My.Computer.FileSystem.FileExists(IconPath) Then
            IconPath = System.IO.Path.Combine(MacroPath, IconName)
            If Not My.Computer.FileSystem.FileExists(IconPath) Then
                IconPath = AppPath & DEFAULT_ICON
            End If
        End If

        Return IconPath

    End Function

    ''' <summary>
    ''' Takes the folder of the third line-feed-separated line and returns it only if that folder
    ''' exists. Fewer than three lines, or a missing folder, give an empty string.
    ''' </summary>
    Private Function GetExternalProgramPath(StatusBarText As String) As String
        Dim statusBarLines As String()
        Dim FileDir$ = ""

        statusBarLines = StatusBarText.Split(vbLf)
        If statusBarLines.Count >= 3 Then
            FileDir = System.IO.Path.GetDirectoryName(statusBarLines(2))
            If System.IO.Directory.Exists(FileDir) Then
                GetExternalProgramPath = FileDir
            Else
                GetExternalProgramPath = ""
            End If
        Else
            GetExternalProgramPath = ""
        End If


    End Function


    ''' <summary>
    ''' Registers the fixed set of host environment names with their class IDs. The IDs are
    ''' lower-cased here and again in AddEnvironment, and these keys are what SetupEnvironments
    ''' passes to each tool.
    ''' </summary>
    Friend Function DefineEnvironments() As EnvironmentInfos
        Dim envInfos As New EnvironmentInfos()
        envInfos.AddEnvironment("Application", "{26618394-09D6-11d1-BA07-080036230602}".ToLower)
        envInfos.AddEnvironment("Part", "{26618396-09D6-11d1-BA07-080036230602}".ToLower)
        envInfos.AddEnvironment("Sync Part", "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}".ToLower)
        envInfos.AddEnvironment("Assembly", "{26618395-09D6-11d1-BA07-080036230602}".ToLower)
        envInfos.AddEnvironment("Sync Assembly", "{2C3C2A72-3A4A-471d-98B5-E3A8CFA4A2BF}".ToLower)
        envInfos.AddEnvironment("SheetMetal", "{26618398-09D6-11D1-BA07-080036230602}".ToLower)
        envInfos.AddEnvironment("Sync SheetMetal", "{9CBF2809-FF80-4dbc-98F2-B82DABF3530F}".ToLower)
        envInfos.AddEnvironment("Sketch", "{0DDABC90-125E-4cfe-9CB7-DC97FB74CCF4}".ToLower)
        envInfos.AddEnvironment("3DSketch", "{07F05BA4-18CD-4B87-8E2F-49864E71B41F}".ToLower)
        envInfos.AddEnvironment("Draft", "{08244193-B78D-11D2-9216-00C04F79BE98}".ToLower)
        envInfos.AddEnvironment("Drawing View Edit", "{8DBC3B5F-02D6-4241-BE96-B12EAF83FAE6}".ToLower)
        envInfos.AddEnvironment("2D Model", "{F6031120-7D99-48a7-95FC-EEE8038D7996}".ToLower)
        envInfos.AddEnvironment("Edit Block View", "{892A1CDA-12AE-4619-BB69-C5156C929832}".ToLower)
        envInfos.AddEnvironment("Edit Block InPlace", "{308A1927-CDCE-4b92-B654-241362608CDE}".ToLower)

        Return envInfos
    End Function


End Module

Imports System.IO
Imports Microsoft.Win32
Imports VALRETIA.Framework.Text
Imports System.Runtime.InteropServices
Imports SolidEdgeFramework_VALRETIA
Imports VALRETIA.Framework
Imports VALRETIA


''' <summary>
''' ==============================================================================
''' AddinStartPoint
''' ------------------------------------------------------------------------------
''' This is the starting point for this Add-In.
''' </summary>
''' <remarks>
''' ==============================================================================
<Guid("535F00BD-BC62-472e-9ED2-0F8D397947EF"), ProgId("VALRETIATools.Addin"), ComVisible(True)>
Public Class VALRETIAAddin : Inherits SolidEdgeAddin
    Implements SolidEdgeFramework_VALRETIA.ISEAddInEventsEx
    Implements SolidEdgeFramework_VALRETIA.ISEAddInEventsEx2

    Private Const MAX_OFFLINE_HOURS As Integer = 23
    Private _RibbonTabName As String
    Private _DoInitButtons As Boolean
    Private _VersionUpdateShown As Boolean = False
    Private _LicenseWarningShown As Boolean = False
    Private _GlobalPathWarningShown As Boolean = False

    Private _application As SolidEdgeFramework_VALRETIA.Application
    Private _addinEx As SolidEdgeFramework_VALRETIA.ISEAddInEx
    Private _connectionPointDictionary As New Dictionary(Of System.Runtime.InteropServices.ComTypes.IConnectionPoint, Integer)
    Private _Logger As log4net.ILog = Nothing
    Private _AddinTestMode As Boolean = False
    ''' <summary>
    ''' Do not show the version info message in the next new SE session.
    ''' </summary>
    ''' <returns>True if message should be suppressed</returns>
    Private Function HideNewVersionMessage() As Boolean
        ' Either setting hides the message. The user setting is only read when the global
        ' setting does not already hide it.
        Dim oHideVersionMessage As Boolean = False
        oHideVersionMessage = ToolsPreferences.IsVersionMessageHidden
        If Not oHideVersionMessage Then
            oHideVersionMessage = ToolsPreferences.IsUserVersionMessageHidden
        End If
        Return oHideVersionMessage
    End Function


#Region "Application Event Handling"


    'Member variable for ApplicationEvents Events
    Private WithEvents EdgeAppEvents As ISEApplicationEvents_Event

    Private Sub EdgeAppEvents_AfterEnvironmentActivate(theEnvironment As Object) Handles EdgeAppEvents.AfterEnvironmentActivate
        Dim oEnv As SolidEdgeFramework_VALRETIA.Environment = TryCast(theEnvironment, SolidEdgeFramework_VALRETIA.Environment)
        ' Nothing is shown in the bare "Application" environment or while Solid Edge is
        ' invisible, for example when it is driven by automation. The warnings wait for the
        ' first visible document environment, and each one is limited to once per session by
        ' its own flag.
        If oEnv IsNot Nothing AndAlso (oEnv.Name <> "Application" And _application.Visible) Then
            ShowLicenseTimeLeft()
            ShowGlobalWarnings()
            ShowNewVersionMessage()
        End If
    End Sub

#End Region

#Region "Startpoint for Add-In"

    ''' <summary>
    ''' This method is the starting point of the Add-In
    '''    It is called by Solid Edge when the Add-In is loaded
    ''' </summary>
    ''' <param name="application">The instance of the Solid Edge application</param>
    ''' <param name="ConnectMode">Describes how the Add-In is being loaded</param>
    ''' <param name="AddInInstance">The instance of this Add-In</param>
    ''' <remarks></remarks>
    Public Overrides Sub AddinOnConnection(ByVal application As SolidEdgeFramework_VALRETIA.Application, ByVal ConnectMode As SolidEdgeFramework_VALRETIA.SeConnectMode, ByVal AddInInstance As SolidEdgeFramework_VALRETIA.AddIn)
        MyBase.AddinOnConnection(application, ConnectMode, AddInInstance)

        Me._application = application
        Me._addinEx = CType(AddInInstance, SolidEdgeFramework_VALRETIA.ISEAddInEx)
        ' Only the text before the first dot is used as the major version. If it is not
        ' numeric, ver stays 0 and every call below receives version 0.
        Dim verParts As String() = _application.Version.Split("."c)
        Dim ver As Integer

        Try
            ver = CInt(verParts(0))
        Catch ex As Exception
            'do nothing
        End Try
        verParts = Nothing
        ' _Logger is Nothing until this runs, so no logging may be moved above this line. That
        ' includes the version parse just above.
        InitLogging(MyBase.GetType().Namespace)
        ' Test mode depends on the parsed major version, so this must follow the parse.
        _AddinTestMode = AddinPreferences.AddinTestMode(ver)
        _Logger.Info("-------------------------------------------------------")
        _Logger.Info("--- OnConnection: SE TOOLS Addin for Solid Edge")
        _Logger.Info("-------------------------------------------------------")
        _Logger.Info("Solid Edge Version: " & Me._application.Version)
        _Logger.Info(".NET Version: " & System.Environment.Version.ToString)
        'Init Solid Edge access
        SECommands.InitCommands(ver, Me._application, Me._addinEx, _AddinTestMode)

        ''' =======================================================================
        ''' Set Add-In description (Text for the Add-In in the Resource File)
        ''' =======================================================================
        _RibbonTabName = AddinPreferences.MenuTabName(SECommands.MyNLS)

        AddInInstance.Description = vbLf & _RibbonTabName
        If _AddinTestMode Then _Logger.Info("After InitCommands, Addin Tab: " & AddInInstance.Description)


        ''' =======================================================================
        ''' Add link to StartupPage
        ''' =======================================================================
        If _AddinTestMode Then _Logger.Info("Add links to StartupPage")
        SEHomeLinks.AddOurHomeUserLink(ver, InternetHelper.ToolsBaseURL, SECommands.MyNLS)
        If (_AddinTestMode) Then
            SEHomeLinks.ReportUserLinks(ver)
            _Logger.Info("End add links to StartupPage")
        End If
        If AddinPreferences.AutoUpdateUI(ver) Then _Logger.Info("Force SE to update UI for this AddIn")
        ' The GUI version is derived from the tab name and the AutoUpdateUI flag. When this
        ' value differs from the last session, Solid Edge rebuilds the add-in's ribbon, as the
        ' log line above describes.
        AddInInstance.GuiVersion = SECommands.MyAddinTools.GetToolsHashCode(_RibbonTabName, AddinPreferences.AutoUpdateUI(ver))
        _Logger.Debug("The addin GUI Version is " & AddInInstance.GuiVersion)
        _Logger.Debug("The addin assigned GUID is " & AddInInstance.GUID)

        ''' =======================================================================
        ''' handle Application events
        ''' Add Startup Page
        ''' =======================================================================
        EdgeAppEvents = CType(Me._application.ApplicationEvents, SolidEdgeFramework_VALRETIA.ISEApplicationEvents_Event)
        If _AddinTestMode Then _Logger.Debug("Hook to events")
        ' This subscribes this object to the ISEAddInEventsEx2 connection point, which
        ' delivers the OnCommand, UpdateUI and help callbacks below. The cookie is kept so it
        ' can be released on disconnection.
        Me.HookEvents(Me._addinEx, GetType(SolidEdgeFramework_VALRETIA.ISEAddInEventsEx2).GUID)
        _Logger.Info("Finish AddinOnConnection")

    End Sub

    ''' <summary>
    ''' This method is called by Solid Edge when the Add-In ist unloaded.
    ''' </summary>
    ''' <param name="DisconnectMode"></param>
    ''' <remarks></remarks>
    Public Overrides Sub AddinOnDisconnection(ByVal DisconnectMode As SolidEdgeFramework_VALRETIA.SeDisconnectMode)
        MyBase.AddinOnDisconnection(DisconnectMode)

        _Logger.Info("-------------------------------------------------------")
        _Logger.Info("--- OnDisconnection")
        _Logger.Info("-------------------------------------------------------")
        _Logger.Info("terminate command")
        ' Commands are terminated before the events are unhooked. Solid Edge can still call
        ' into the add-in until UnhookAllEvents has run.
        SECommands.TerminateCommands()
        Me.UnhookAllEvents()
        _Logger.Info("After terminate")

    End Sub

    ''' <summary>
    ''' Environments are where Solid Edge stores everything that is being displayed
    ''' on the user interface in a particular environment. For example, when you're
    ''' in the Solid Edge part environment, certain commands from the main Solid Edge
    ''' menu appear also on the Part environment menu. These commands are defined in 
    ''' Solid Edge as belonging to the part environment, and I would become part of
    ''' that environment when you edit a part document in Solid Edge.
    ''' 
    ''' When a user enters a Solid Edge environment, Solid Edge calls:
    '''         AddinOnConnectToEnvironment(ByVal environment As Environment, _
    '''                                     ByVal firstTime As Boolean)
    ''' in each Add-In in case the Add-In needs to do something when connecting to the
    ''' environment.  
    ''' </summary>
    ''' <param name="environment">The environment that is being connected to</param>
    ''' <param name="firstTime">True if this is this Add-In's first connect.</param>
    ''' <remarks></remarks>
    Public Overrides Sub AddinOnConnectToEnvironment(ByVal environment As SolidEdgeFramework_VALRETIA.Environment, _
        ByVal firstTime As Boolean)

        MyBase.AddinOnConnectToEnvironment(environment, firstTime)
        If (_AddinTestMode) Then _Logger.Info("OnConnectToEnvironment for " & environment.CATID)
        ' Buttons are only created for environments for which command lists were generated.
        ' All other environments get nothing from this add-in.
        If SECommands.GenerateEnvironmentCommands(environment.CATID) Then
            _Logger.Info("SetAddinInfo for " & SECommands.MyEnvironments.Item(environment.CATID).Name & " (" & environment.CATID & ")")
            Dim dllFileName As String
            Dim dllFolder As String
            Dim loadHandle As Integer
            dllFileName = System.Reflection.Assembly.GetExecutingAssembly.Location
            dllFolder = My.Application.Info.DirectoryPath
            ' The handle of this add-in's own DLL is passed to SetAddInInfo as the module that
            ' Solid Edge reads the command resources from.
            loadHandle = Win32.api_LoadLibrary(dllFileName)
            With SECommands.MyEnvironments.Item(environment.CATID)
                If .CommandCount > 0 Then
                    Try
                        ' If registration fails, the method returns without creating any
                        ' buttons for this environment.
                        _addinEx.SetAddInInfo( _
                              loadHandle _
                            , environment.CATID _
                            , _RibbonTabName _
                            , -1 _
                            , -1 _
                            , -1 _
                            , -1 _
                            , .CommandCount _
                            , SECommands.MyCommandText _
                            , .SECommandIds)
                    Catch ex As Exception
                        _Logger.Error("Failed to set SetAddInInfo")
                        Exit Sub
                    End Try
                End If
                ' firstTime is False when Solid Edge already holds this add-in's buttons for
                ' the environment. Setting _DoInitButtons makes the next OnCommandUpdateUI
                ' reload faces, styles and help on those existing buttons.
                If Not firstTime Then
                    _Logger.InfoFormat("Environment has {0} command bar buttons. ", .CommandCount)
                    _DoInitButtons = True
                End If
                _Logger.InfoFormat("Create {0} command bar buttons for environment. ", .CommandCount)
                ' A failure on one button is logged and the remaining buttons are still
                ' created. Index i must match across GroupNames, CommandIds, CommandIcons,
                ' CommandStyles, the help lists and Buttons.
                For i As Integer = 0 To .CommandCount - 1
                    Try
                        Dim groupName As String = .GroupNames(i)
                        .Buttons(i) = _addinEx.AddCommandBarButton(environment.CATID, groupName, .CommandIds(i))
                        .Buttons(i).LoadFace(.CommandIcons(i))
                        .Buttons(i).Style = .CommandStyles(i)
                        ' With HTML help, buttons get no HelpFile or HelpContextId. A command
                        ' without its own help file falls back to the release notes file.
                        If Not SECommands.UseHTMLHelp Then
                            If .CommandHelpFile(i) = String.Empty Then
                                .Buttons(i).HelpFile = SECommands.ReleasenotesHelpFile
                                ' Integer division rounds the command ID down to its hundred,
                                ' so 1234 maps to help context 1200. Every command in the same
                                ' block of 100 therefore opens the same release notes topic.
                                .Buttons(i).HelpContextId = (.CommandIds(i) \ 100) * 100
                            Else
                                .Buttons(i).HelpFile = .CommandHelpFile(i)
                                .Buttons(i).HelpContextId = .CommandHelpIndex(i)
                            End If
                        End If
                    Catch ex As Exception
                        _Logger.Error("Failed to set CommandBarButton")
                    End Try
                Next
            End With
        End If
    End Sub

#End Region

#Region "Implement ISEAddInEventsEx2 Interface"

    ''' <summary>
    ''' The OnCommand method is called when the presses a button from the menu or toolbar
    ''' that this Add-In created.
    ''' </summary>
    ''' <param name="CommandID">The ID of the button pressed</param>
    ''' <remarks></remarks>
    Sub OnCommand(ByVal CommandID As Integer) Implements SolidEdgeFramework_VALRETIA.ISEAddInEventsEx.OnCommand
        If (_AddinTestMode) Then
            _Logger.Debug("OnCommand:  " & CommandID)
        End If
        'given a command id
        '- find key
        'given a key
        '- call addin method or
        '- start tool
        SECommands.CallToolCommand(CommandID, _application.ActiveDocument)

    End Sub

    ''' <summary>
    ''' The context arguments are ignored, and the command always runs against the application's
    ''' active document.
    ''' </summary>
    Sub OnCommand(ByVal CommandID As Integer, _
                  ByVal Context As SolidEdgeFramework_VALRETIA.ShortCutMenuContextConstants, _
                  ByVal ActiveDocumentType As SolidEdgeFramework_VALRETIA.DocumentTypeConstants, _
                  ByVal pActiveDocument As Object, _
                  ByVal pActiveWindow As Object, _
                  ByVal pActiveSelectSet As Object) Implements SolidEdgeFramework_VALRETIA.ISEAddInEventsEx2.OnCommand
        If (_AddinTestMode) Then
            _Logger.Debug("OnCommand:  " & CommandID)
        End If
        'given a command id
        '- find key
        'given a key
        '- call addin method or
        '- start tool
        SECommands.CallToolCommand(CommandID, _application.ActiveDocument)

    End Sub
    ''' <summary>
    ''' Does nothing; it exists only to satisfy ISEAddInEventsEx.
    ''' </summary>
    Sub OnCommand0(ByVal CommandID As Integer) Implements SolidEdgeFramework_VALRETIA.ISEAddInEventsEx.OnCommand0

    End Sub

    ''' <summary>
    ''' The OnCommandUpdateUI is called when Solid Edge needs to query information
    ''' about a button (command) that this Add-In created.
    ''' You can dynamically enable or disable a button, you can give it a different
    ''' icon, text, or tooltip than it started with. This method is how you do that.
    ''' </summary>
    ''' <param name="CommandID">The command to update</param>
    ''' <param name="CmdFlags">The status flags for that command</param>
    ''' <param name="MenuItemText">The menu text for that command</param>
    ''' <param name="IDBitmap">The bitmap image for the command</param>
    ''' <remarks></remarks>
    Sub OnCommandUpdateUI(ByVal CommandID As Integer, _
                          ByRef CmdFlags As Integer, _
                          ByRef MenuItemText As String, _
                          ByRef IDBitmap As Integer) Implements SolidEdgeFramework_VALRETIA.ISEAddInEventsEx.OnCommandUpdateUI
        ' This runs on every UI query for every command. oEnv is released at the end of each
        ' call.
        Dim oEnv As SolidEdgeFramework_VALRETIA.Environment = _application.Environments.Item(_application.ActiveEnvironment)
        If (_DoInitButtons) Then
            Dim oLoadedButton As SolidEdgeFramework_VALRETIA.CommandBarButton = Nothing
            Dim oCommandBars As SolidEdgeFramework_VALRETIA.CommandBars = Nothing
            oCommandBars = oEnv.CommandBars
            'Restore the toolbar icons after change of the environment
            With SECommands.MyEnvironments.Item(oEnv.CATID)

                ' The loop bound comes from CommandIds but the lookup uses SECommandIds. Both
                ' lists, plus CommandIcons, CommandStyles and the help lists, must hold the
                ' same number of entries in the same order.
                For i As Integer = 0 To .CommandIds.Count - 1
                    ReleaseCOM(oLoadedButton)
                    oLoadedButton = oCommandBars.FindControl(SolidEdgeFramework_VALRETIA.SeControlType.seControlTypeCommandButton, .SECommandIds(i), Nothing, Nothing)
                    If Not oLoadedButton Is Nothing Then
                        ' The flag clears as soon as any button is found, but the loop still
                        ' finishes for the rest. If no button is found, the flag stays set and
                        ' the restore is retried on every later UI update.
                        _DoInitButtons = False
                        oLoadedButton.LoadFace(.CommandIcons(i))
                        oLoadedButton.Style = .CommandStyles(i)
                        If Not SECommands.UseHTMLHelp Then
                            If .CommandHelpFile(i) = String.Empty Then
                                oLoadedButton.HelpFile = SECommands.ReleasenotesHelpFile
                                oLoadedButton.HelpContextId = (.CommandIds(i) \ 100) * 100
                            Else
                                oLoadedButton.HelpFile = .CommandHelpFile(i)
                                oLoadedButton.HelpContextId = .CommandHelpIndex(i)
                            End If
                        End If
                    End If
                Next

            End With
            ReleaseCOM(oCommandBars)
            ReleaseCOM(oLoadedButton)

        End If
        ReleaseCOM(oEnv)

        ' The flags come from the tool's own update logic. When update text exists, the
        ' text-defined flag is added so Solid Edge shows MenuItemText instead of the stored
        ' label. Empty text keeps the default label.
        CmdFlags = SECommands.UpdateToolCommand(CommandID)
        Dim CommandText As String = SECommands.GetCommandUpdateText(CommandID)
        If Not String.IsNullOrEmpty(CommandText) Then
            _Logger.DebugFormat("Command active={0}, {1}={2}", CmdFlags <> 0, CommandID, CommandText)
            CmdFlags = CmdFlags Or SolidEdgeFramework_VALRETIA.SeUpdateMenuItemFlags.seUpdateMenuItemTextDefined
            MenuItemText = CommandText
        End If

    End Sub

    Sub OnCommandUpdateUI(ByVal CommandID As Integer, _
                            ByVal Context As SolidEdgeFramework_VALRETIA.ShortCutMenuContextConstants, _
                            ByVal ActiveDocumentType As SolidEdgeFramework_VALRETIA.DocumentTypeConstants, _
                            ByVal pActiveDocument As Object, _
                            ByVal pActiveWindow As Object, _
                            ByVal pActiveSelectSet As Object, _
                            ByRef CommandFlags As Integer, _
                            ByRef MenuItemText As String, _
                            ByRef BitmapID As Integer) Implements SolidEdgeFramework_VALRETIA.ISEAddInEventsEx2.OnCommandUpdateUI
        ' The context, document, window and selection arguments are dropped. Both interfaces
        ' share the same update logic.
        OnCommandUpdateUI(CommandID, CommandFlags, MenuItemText, BitmapID)
    End Sub

    Public Sub OnCommandUpdateUI0(ByVal CommandID As Integer, _
                                  ByRef CommandFlags As Integer, _
                                  ByRef MenuItemText As String, _
                                  ByRef BitmapID As Integer) Implements SolidEdgeFramework_VALRETIA.ISEAddInEventsEx.OnCommandUpdateUI0
    End Sub
    ''' <summary>
    ''' The OnCommandHelp method is called when a user selects
    ''' a menu command or toolbar button and presses F1.
    ''' </summary>
    ''' <param name="hFrameWnd">The window the command is in</param>
    ''' <param name="HelpCommandID">The command ID of the command that the user pressed F1 on</param>
    ''' <param name="CommandID">The command ID of the command before the user pressed F1</param>
    ''' <remarks></remarks>
    Sub OnCommandHelp(ByVal hFrameWnd As Integer, _
                      ByVal HelpCommandID As Integer, _
                      ByVal CommandID As Integer) Implements SolidEdgeFramework_VALRETIA.ISEAddInEventsEx.OnCommandHelp
        ' Shows the raw IDs in a message box; no help file is opened from here.
        MsgBox("Command Help: Window: " & hFrameWnd.ToString & _
                      ", HelpID: " & HelpCommandID.ToString & _
                      ", CommandID: " & CommandID.ToString)
    End Sub

    Private Sub ISEAddInEventsEx2_OnCommandHelp(ByVal hFrameWnd As Integer, _
                      ByVal HelpCommandID As Integer, _
                      ByVal CommandID As Integer) Implements SolidEdgeFramework_VALRETIA.ISEAddInEventsEx2.OnCommandHelp
        MsgBox("Command Help: Window: " & hFrameWnd.ToString & _
                      ", HelpID: " & HelpCommandID.ToString & _
                      ", CommandID: " & CommandID.ToString)
    End Sub

    Sub OnCommandHelp0(ByVal hFrameWnd As Integer, _
              ByVal HelpCommandID As Integer, _
              ByVal CommandID As Integer) Implements SolidEdgeFramework_VALRETIA.ISEAddInEventsEx.OnCommandHelp0

    End Sub

    ''' <summary>
    ''' The OnCommandOnLineHelp method is called when a user selects
    ''' a menu command or toolbar button and presses Shift+F1.
    ''' </summary>
    ''' <param name="HelpCmdID"></param>
    ''' <param name="CmdID"></param>
    ''' <param name="HelpURL"></param>
    ''' <remarks></remarks>
    Sub OnCommandOnLineHelp(ByVal HelpCmdID As Integer, _
                            ByVal CmdID As Integer, _
                            ByRef HelpURL As String) Implements SolidEdgeFramework_VALRETIA.ISEAddInEventsEx.OnCommandOnLineHelp

        Dim tool As Integer
        Dim toolCommand As Int16

        'find the tool
        Call SECommands.CommandByKey(CmdID, tool, toolCommand)

        'get help topic
        Dim helpTopic As String = SECommands.MyAddinTools.ToolHelp.GetHelpURL(SECommands.MyAddinTools, tool, toolCommand)
        ' An empty topic leaves HelpURL as Solid Edge passed it in.
        If helpTopic <> String.Empty Then HelpURL = helpTopic

    End Sub

    Private Sub ISEAddInEventsEx2_OnCommandOnLineHelp(ByVal HelpCommandID As Integer, _
                                    ByVal CommandID As Integer, _
                                    ByRef HelpURL As String) Implements SolidEdgeFramework_VALRETIA.ISEAddInEventsEx2.OnCommandOnLineHelp
        OnCommandOnLineHelp(HelpCommandID, CommandID, HelpURL)
    End Sub
#End Region

#Region "Local subs"

    Private Sub InitLogging(ByVal configEmbeddedNamespace As String)
        Dim asm As System.Reflection.Assembly
        asm = System.Reflection.Assembly.GetExecutingAssembly()
        Dim logConfigPath As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(asm.Location), "SEToolsAddinLogConfig.xml")
        ' A config file next to the DLL takes precedence. If it exists but leaves the
        ' repository unconfigured, the embedded config is loaded instead.
        If System.IO.File.Exists(logConfigPath) Then
            log4net.Config.XmlConfigurator.Configure(New System.IO.FileInfo(logConfigPath))
            If Not log4net.LogManager.GetRepository.Configured Then
                ' do logging configure from embedded resource
                LoadEmbeddedConfig(configEmbeddedNamespace, "log4netConfig.xml", asm)
            End If
            ' The logger is named after this class whichever config was used.
            _Logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
            _Logger.Info("Start logging. Use log config from : " & logConfigPath)
        Else
            LoadEmbeddedConfig(configEmbeddedNamespace, "log4netConfig.xml", asm)
            _Logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
            _Logger.Info("Start logging. Use log config embedded")
        End If
    End Sub

    Private Sub ShowLicenseTimeLeft()
        ' The flag is set even when no message appears, so the license is checked only once
        ' per session.
        If Not _LicenseWarningShown Then
            Dim licSrc As ILicenseProviderReader = SECommands.MyAddinTools.LicenseProvider.LicenseSource
            Select Case licSrc.LicenseType
                ' Normal licenses never produce a message.
                Case ILicenseProviderReader.ELicenseType.Normal
                Case ILicenseProviderReader.ELicenseType.Demo, ILicenseProviderReader.ELicenseType.Subscription
                    ' Zero or negative days means expired. Otherwise the warning shows the
                    ' remaining days once they reach the threshold; with a threshold of 14, 14
                    ' days left warns and 15 does not.
                    If (licSrc.GetDaysToLicenseEnd(System.DateTime.Today) <= 0) Then
                        MsgBox(
                            SECommands.MyAddinTools.GetNlsWithDefault(SECommands.MyNLS, "ToolsAddin.LicensePeriod", "License period expired") _
                            , MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                    Else
                        If (licSrc.GetDaysToLicenseEnd(System.DateTime.Today) <= SECommands.MyAddinTools.LicenseProvider.LicenseWarnThreshold) Then
                            MsgBox(SECommands.MyAddinTools.GetNlsWithDefault(SECommands.MyNLS, "ToolsAddin.LicensePeriodDaysLeft", "License period will end in \(0) days!\nLicense count = \(1)" _
                                , licSrc.GetDaysToLicenseEnd(System.DateTime.Today).ToString _
                                , licSrc.LicenseCount.ToString) _
                                , MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                        End If
                    End If
                Case Else
                    ' Other license types warn only when some tools require a license and none
                    ' of them is enabled.
                    If (SECommands.MyAddinTools.ToolsThatNeedLicensesCount > 0 And Not SECommands.MyAddinTools.AnyToolEnabled) Then
                        MsgBox(SECommands.MyAddinTools.GetNlsWithDefault(SECommands.MyNLS, "ToolsAddin.LicenseInvalid", "Invalid License", licSrc.LicenseErrorText), MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                    End If
            End Select
            _LicenseWarningShown = True
        End If
    End Sub

    Private Sub ShowGlobalWarnings()
        If Not _GlobalPathWarningShown Then
            If Not SECommands.MyAddinTools.GlobalPathInfos.PathExists Then
                MsgBox(SECommands.MyNLS.NLTranslate("ToolsAddin", "GlobalPrefencesPathNotFound", SECommands.MyAddinTools.GlobalPathInfos.PreferencesPath), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            End If
            ' Only an offline period longer than MAX_OFFLINE_HOURS is reported: 23 hours gives
            ' no message, anything above does.
            If SECommands.MyAddinTools.GlobalPathInfos.PathIsOffline AndAlso SECommands.MyAddinTools.GlobalPathInfos.OfflineHours > MAX_OFFLINE_HOURS Then
                MsgBox(SECommands.MyNLS.NLTranslate("ToolsAddin", "GlobalPrefencesOffline", SECommands.MyAddinTools.GlobalPathInfos.SavedPreferencesPath, SECommands.MyAddinTools.GlobalPathInfos.OfflineHours), MsgBoxStyle.Information, My.Application.Info.ProductName)
            End If
            _GlobalPathWarningShown = True
        End If
    End Sub

    Private Sub ShowNewVersionMessage()
        If Not _VersionUpdateShown Then
            ' The flag is set before any check, so a missing setup version or a failing dialog
            ' still prevents another check in this session.
            _VersionUpdateShown = True
            If SECommands.MyAddinTools.SetupVersion Is Nothing Then
                _Logger.Error("No Setup Version found")
            Else
                ' When the message is hidden, the web site is not queried at all.
                If HideNewVersionMessage() Then
                    _Logger.Info("Version info message is hidden, no test for version on company web site!")
                Else
                    'Check for new version update
                    Dim oNewVersion As String = ""
                    Dim oNewSeVersion As String = ""

                    If SECommands.MyAddinTools.ToolVersionInfo.NewVersionAvailable(SECommands.MyAddinTools.SetupVersion, SECommands.MyAddinTools.SEVersion, oNewVersion, oNewSeVersion) Then
                        _Logger.InfoFormat("New versions are available: SE Tools={0}, Solid Edge={1}", oNewVersion, oNewSeVersion)
                        Dim newVersionDialog As New VersionDialog
                        newVersionDialog.NewSeVersion = oNewSeVersion
                        newVersionDialog.NewVersion = oNewVersion
                        newVersionDialog.ShowDialog()
                        newVersionDialog.Dispose()
                    Else
                        _Logger.Info("No new versions found")
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub LoadEmbeddedConfig(ByVal assemblyNamespace As String, ByVal configFileName As String, ByVal asm As System.Reflection.Assembly)
        ' The resource name is namespace, dot, file name; namespace "A.B" with
        ' "log4netConfig.xml" gives "A.B.log4netConfig.xml". The name must match the embedded
        ' resource exactly, including case.
        Dim stream As System.IO.Stream = asm.GetManifestResourceStream(assemblyNamespace + "." + configFileName)
        If stream Is Nothing Then Exit Sub
        log4net.Config.XmlConfigurator.Configure(stream)
        stream.Close()
    End Sub

    ''' <summary>
    ''' Decrements the runtime callable wrapper's reference count; the object must not be used
    ''' again by this code. Nothing and managed (non-COM) objects are skipped silently.
    ''' </summary>
    Private Sub ReleaseCOM(ByVal ThisObject As Object)
        If ThisObject IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(ThisObject) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(ThisObject)
    End Sub

    Private LicTimer As System.Timers.Timer

    Private Sub StartHeartBeat()
        LicTimer = New System.Timers.Timer(10000)
        LicTimer.Enabled = True
        AddHandler LicTimer.Elapsed, AddressOf OnTimedEvent
    End Sub

    Private Shared Sub OnTimedEvent(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs)

    End Sub

#End Region

    ''' <summary>
    ''' The cookie is stored with its connection point so UnhookAllEvents can unadvise it. If
    ''' the source has no such connection point, nothing is stored and no callbacks arrive.
    ''' </summary>
    Private Sub HookEvents(ByVal eventSource As Object, ByVal eventGuid As Guid)
        Dim conPoint As System.Runtime.InteropServices.ComTypes.IConnectionPoint = Nothing
        Dim conCookie As Integer = Nothing

        CType(eventSource, ComTypes.IConnectionPointContainer).FindConnectionPoint(eventGuid, conPoint)
        If conPoint IsNot Nothing Then
            conPoint.Advise(Me, conCookie)
            Me._connectionPointDictionary.Add(conPoint, conCookie)
        End If
    End Sub

    Private Sub UnhookAllEvents()
        Dim kvp As System.Collections.Generic.KeyValuePair(Of System.Runtime.InteropServices.ComTypes.IConnectionPoint, Integer)
        Dim enumerator As System.Collections.Generic.Dictionary(Of System.Runtime.InteropServices.ComTypes.IConnectionPoint, Integer).Enumerator
        enumerator = Me._connectionPointDictionary.GetEnumerator
        While enumerator.MoveNext()
            kvp = enumerator.Current
            ' Every advised cookie is released. Clearing afterwards makes a second call do
            ' nothing.
            kvp.Key.Unadvise(kvp.Value)
        End While
        Me._connectionPointDictionary.Clear()
    End Sub

#Region "Setup"

    ''' <summary>
    ''' Some subroutines used to register and unregister this application as a COM
    '''  object.  These functions are called when this file is compiled into a DLL
    ''' (which is required in order to run within Solid Edge) and register
    ''' this file as a COM object with the windows registry
    ''' </summary>
    ''' <param name="t">Used to determine the type of COM object</param>
    ''' <remarks></remarks>
    <ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal t As Type)
        ' This runs during COM registration and writes under HKEY_CLASSES_ROOT\CLSID\{guid}.
        ' AutoConnect = 1 makes Solid Edge load the add-in at startup.
        Dim rk As RegistryKey = Nothing
        Dim rk2 As RegistryKey = Nothing
        Dim Env As EnvironmentInfos = SECommands.DefineEnvironments

        ' Exceptions are swallowed, so registration never fails because of these keys. The
        ' Finally block closes whatever was opened.
        Try
            ' Open the CLSID\{guid} key for write access.
            rk = Registry.ClassesRoot.CreateSubKey("CLSID\{" _
                & t.GUID.ToString & "}")

            ' Set value of "AutoConnect" to 1.
            rk.SetValue("AutoConnect", 1)


            ' Set the display name of the add-in.
            If (Not t.Assembly.IsDefined(GetType(System.Reflection.AssemblyTitleAttribute), True)) Then
            Else
                Dim oAsmAttribs As System.Reflection.AssemblyTitleAttribute =
                        CType(
                            System.Reflection.AssemblyTitleAttribute.GetCustomAttribute(t.Assembly,
                                                        GetType(System.Reflection.AssemblyTitleAttribute)),
                                        System.Reflection.AssemblyTitleAttribute
                        )
                ' 409 and 407 are the locale IDs for US English and German; both get the same
                ' title.
                rk.SetValue("409", oAsmAttribs.Title)
                rk.SetValue("407", oAsmAttribs.Title)
            End If

            ' Set the description of the add-in.
            If (Not t.Assembly.IsDefined(GetType(System.Reflection.AssemblyDescriptionAttribute), True)) Then
            Else
                Dim oAsmAttribs As System.Reflection.AssemblyDescriptionAttribute =
                    CType(
                        System.Reflection.AssemblyDescriptionAttribute.GetCustomAttribute(t.Assembly,
                                                    GetType(System.Reflection.AssemblyDescriptionAttribute)),
                                    System.Reflection.AssemblyDescriptionAttribute
                    )
                rk2 = rk.CreateSubKey("Summary")
                rk2.SetValue("", "description of this Solid Edge AddIn")
                rk2.SetValue("409", oAsmAttribs.Description)
                rk2.SetValue("407", oAsmAttribs.Description)
                rk2.Close()

            End If

            ' To specify that the add-in implements a particular Solid Edge
            ' category, add a subkey under the Implemented Categories key 
            ' using the category GUID as the name of the subkey.
            rk.CreateSubKey("Implemented Categories\" + "{26B1D2D1-2B03-11d2-B589-080036E8B802}").Close()

            ' One subkey per environment ID decides which environments the add-in connects to.
            For i As Integer = 0 To Env.Count - 1
                Console.WriteLine("Register for environment " & Env.Values(i).ID & "(" & Env.Values(i).Name & ")")
                rk.CreateSubKey("Environment Categories\" & Env.Values(i).ID).Close()
            Next

            Console.WriteLine("Assembly location " & System.IO.Path.GetDirectoryName(t.Assembly.Location))

        Catch ex As Exception
        Finally
            If Not (rk2 Is Nothing) Then rk2.Close()
            If Not (rk Is Nothing) Then rk.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Called when this .dll is unregistered to remove the entries from the windows
    ''' registry
    ''' </summary>
    ''' <param name="t">Used to determine the type of COM object</param>
    ''' <remarks></remarks>
    <ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal t As Type)
        ' Deleting the whole tree also removes the Summary and category subkeys. Errors, such
        ' as an absent key, are ignored.
        Try
            Registry.ClassesRoot.DeleteSubKeyTree("CLSID\{" _
                & t.GUID.ToString & "}")

        Catch ex As Exception
        End Try

    End Sub

#End Region


End Class

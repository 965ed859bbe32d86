' Implements the IPBUTool interface through which a host loads this tool, lists its commands and
' starts them. All three initialize entry points funnel into Initialize, which fills the shared
' fields: the Solid Edge application, the add-in wrapper, the version, the language strings, the
' options, the command table and the Teamcenter-derived managed mode. Inside Solid Edge, commands
' unlock only if CheckSEVersion passes, and a missing global preferences file always locks them.
' The command getters index ToolCommands.CommandDefinitions, and the event handlers open drafts
' queued in ToolBase.ToolPostActionInfo after a command runs.
Imports VALRETIATool.VALRETIAToolInterfaces2
Imports log4net
Imports System.Reflection
Imports System.Collections.ObjectModel

Imports VALRETIA.SolidEdge.Eableapp
Imports VALRETIA.SolidEdge.Teamcenter
Imports SolidEdgeFramework_VALRETIA

''' <summary>
''' Implementation of the used IPBUTool interfaces
''' </summary>
Public Class VALRETIATool
    Implements IPBUTool

    Public Const VALRETIA_TOOL_INTERFACE As Integer = 2

#Region "private members"
    ''' <summary>
    ''' Assigned in Initialize, before CheckSEVersion can log through it.
    ''' </summary>
    Dim logger As ILog = Nothing
    Private _IsInitialized As Boolean = False
    Private _CommandsUnlocked As Boolean = False
    Private _HelpFile As String = ""
    ''' <summary>
    ''' The Shared fields are common to every instance and are read by other code in the assembly
    ''' through the Friend properties below.
    ''' </summary>
    Private Shared _SEApplication As SolidEdgeFramework_VALRETIA.Application
    Private Shared _SolidAddin As SolidEdgeAddin
    Private Shared _SolidEdgeVersion As Integer
    Private Shared _SolidEdgeMPack As Integer
    Private Shared _ToolCommands As ToolCommands
    Private Shared _Nls As Framework.Text.NLS
    Private Shared _ToolOptions As MyProgramOptions
    Private _culture As String
    Private Shared _UnlockMessage As String = ""
#End Region

    ''' <summary>
    ''' Declared WithEvents, so assigning it wires the BeforeCommandRun and AfterCommandRun handlers
    ''' at the end of the class. It is assigned only when commands are unlocked.
    ''' </summary>
    Private WithEvents _EdgeAppEvents As SolidEdgeFramework_VALRETIA.ISEApplicationEvents_Event
    Private _TCConnection As SE_Teamcenter.ETCMode
    ''' <summary>
    ''' While False, the Teamcenter state is queried again in Initialize and before each
    ''' StartCommand.
    ''' </summary>
    Private _TCModeOffline As Boolean
    Private _TCWorkspace As String


#Region "Properites"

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

    Friend Shared ReadOnly Property ToolAddin() As SolidEdgeAddin
        Get
            Return _SolidAddin
        End Get
    End Property

    Friend Shared ReadOnly Property ToolNls() As Framework.Text.NLS
        Get
            Return _Nls
        End Get
    End Property

    Friend Shared ReadOnly Property ToolOptions() As MyProgramOptions
        Get
            Return _ToolOptions
        End Get
    End Property

    Friend Shared ReadOnly Property MyCommands() As ToolCommands
        Get
            Return _ToolCommands
        End Get
    End Property

    Private Shared _ManagedMode As BaseModelInfo.EManagedMode
    Friend Shared ReadOnly Property ManagedMode() As BaseModelInfo.EManagedMode
        Get
            Return _ManagedMode
        End Get
    End Property

    Friend Shared ReadOnly Property ConnectionMessage() As String
        Get
            Return _UnlockMessage
        End Get
    End Property

#End Region

#Region "IPBUTool Interface"

    ''' <summary>
    ''' Initialize this tool. Read the tools language file to get all messages, tooltips and command text.
    ''' </summary>
    ''' <param name="Language">The current solid edge language used to find the language file of the tool.</param>
    ''' <param name="SEApplication">The current solid edge application as object.</param>
    Public Function InitializeTool(ByVal Language As String, ByRef SEApplication As Object) As Boolean Implements IPBUTool.InitializeTool
        ' Passes no add-in and an empty GlobalPath. TryCast yields Nothing when the object is not
        ' a Solid Edge Application.
        If SEApplication Is Nothing Then
            Return Initialize(Language, Nothing, Nothing, "")
        Else
            Return Initialize(Language, Nothing, TryCast(SEApplication, SolidEdgeFramework_VALRETIA.Application), "")
        End If
    End Function

    Public Function InitializeToolEx(Language As String, ByRef SEApplication As Object, GlobalPath As String) As Boolean Implements IPBUTool.InitializeToolEx
        If SEApplication Is Nothing Then
            Return Initialize(Language, Nothing, Nothing, "")
        Else
            Return Initialize(Language, Nothing, TryCast(SEApplication, SolidEdgeFramework_VALRETIA.Application), GlobalPath)
        End If
    End Function

    ''' <summary>
    ''' Takes the add-in rather than the application and reaches the application through the
    ''' add-in's Application property.
    ''' </summary>
    Public Function InitializeToolEx2(Language As String, ByRef SEAddin As Object, GlobalPath As String) As Boolean Implements IPBUTool.InitializeToolEx2
        If SEAddin Is Nothing Then
            Return Initialize(Language, Nothing, Nothing, "")
        Else
            Dim SEAppAddin As SolidEdgeFramework_VALRETIA.AddIn = TryCast(SEAddin, SolidEdgeFramework_VALRETIA.AddIn)
            Return Initialize(Language, SEAppAddin, TryCast(SEAppAddin.Application, SolidEdgeFramework_VALRETIA.Application), GlobalPath)
        End If
    End Function


    Private Function Initialize(ByVal Language As String, ByVal SEAddin As SolidEdgeFramework_VALRETIA.AddIn, ByVal SEAppl As Object, GlobalPath As String) As Boolean
        Dim bNLSError As Boolean = False
        logger = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)
        ' Nothing when SEAppl is not an Application; the code further down relies on the Try block
        ' or on the null checks in CheckSEVersion for that case.
        _SEApplication = TryCast(SEAppl, SolidEdgeFramework_VALRETIA.Application)
        ' With an add-in, the MyAddin wrapper is used; without one, a SolidEdgeAddin is built from
        ' the application.
        If SEAddin IsNot Nothing Then
            _SolidAddin = New MyAddin(SEAddin)
        Else
            _SolidAddin = New SolidEdgeAddin(_SEApplication)
        End If
        ' Reads the version through the add-in wrapper; any failure is swallowed, leaving the
        ' previous values.
        GetAppVersion(_SolidAddin)
        ' With neither add-in nor application, commands are unlocked without any version check.
        If (SEAddin Is Nothing) And (SEAppl Is Nothing) Then
            _CommandsUnlocked = True
        Else
            ' If ToolBase.MY_SE_VERSION is nonzero, the main version must equal it; otherwise it
            ' must not exceed 226. For example, a first version part of 230 fails and locks the
            ' commands.
            _CommandsUnlocked = CheckSEVersion(_SEApplication, ToolBase.MY_SE_VERSION, 226)
            If _CommandsUnlocked Then _EdgeAppEvents = _SEApplication.ApplicationEvents
        End If
        'create information for post command actions
        ToolBase.ToolPostActionInfo = New PostActionInfo

        ' The NLS object is shared and reused across initializations.
        If _Nls Is Nothing Then _Nls = New Framework.Text.NLS
        If Language = "" Then
            _culture = "en-US"
        Else
            _culture = Language
        End If
        ' An empty effective language marks a language error. This makes _IsInitialized False but
        ' does not stop initialization.
        If SetMyLanguage(_culture) = "" Then
            bNLSError = True
        End If

        ' Options are read relative to GlobalPath, and missing global preferences lock the
        ' commands even in standalone use.
        _ToolOptions = New MyProgramOptions(GlobalPath)
        If _ToolOptions.HasGlobalPrefs = False Then
            _CommandsUnlocked = False
            MsgBox(_Nls.GetNLString("MessageText.ErrorPreferenceFile", 0, _ToolOptions.GlobalPrefsError), MsgBoxStyle.Exclamation, "DftMgr")
        End If

        ' Inside Solid Edge, a locked tool stops here. Without an application it continues, so the
        ' logging below still runs.
        If _CommandsUnlocked = False And SEApplication IsNot Nothing Then
            Return False
        End If
        ' The command table exists only when unlocked, which is why GetCommandCount returns 0
        ' otherwise.
        If _CommandsUnlocked Then
            _ToolCommands = New ToolCommands
            _ToolCommands.HelpFile = _HelpFile
        End If
        _ManagedMode = BaseModelInfo.EManagedMode.Unmanaged
        Dim isManaged As Boolean = False
        ' Any exception is swallowed, including one caused by a missing application, and isManaged
        ' stays False.
        Try
            _SEApplication.Get_Set_UseBiDM_SEOption(True, isManaged)
        Catch ex As Exception
        End Try
        _TCWorkspace = ""
        If _TCModeOffline = False Then
            _TCConnection = SE_Teamcenter.GetTCState(_SEApplication)
            ' Relies on the ETCMode ordering: only states at or above Online have a workspace name
            ' read.
            If _TCConnection >= SE_Teamcenter.ETCMode.Online Then
                _TCWorkspace = SE_Teamcenter.WorkspaceName
            End If
        End If
        SE_Teamcenter.SEVersion = _SolidEdgeVersion
        _ManagedMode = GetManagedMode(_TCConnection, isManaged)
        _UnlockMessage = VALRETIA.SETool.DrawingFinder.ToolHelper.GetConnectMessage(_ManagedMode, _TCConnection, _TCWorkspace, _Nls)
        ' The indent is raised only for the following log lines and reset to 0 afterwards.
        VALRETIA.Framework.IO.VALRETIAIndentConverter.Indent = 2
        logger.Debug("Start VALRETIA Tool")
        logger.Debug("global options : " + _ToolOptions.GlobalPrefsFilename)
        logger.Debug("private options: " + _ToolOptions.PrivatePrefsFilename)
        logger.Debug("private common options: " + _ToolOptions.PrivateCommonPrefsFilename)
        VALRETIA.Framework.IO.VALRETIAIndentConverter.Indent = 0
        ' True only when the language was set and the commands are unlocked.
        _IsInitialized = Not bNLSError And _CommandsUnlocked

        Return _IsInitialized
    End Function

    ''' <summary>
    ''' Releases all VALRETIA.Tools specific members and references
    ''' </summary>
    ''' <remarks>The SolidEdge.exe releases SolidEdge reference counted objects (Framework interfaces)</remarks>
    Public Function TerminateTool() As Boolean Implements IPBUTool.TerminateTool
        ' Saves user changes first; _ToolOptions must have been created by Initialize.
        _ToolOptions.SaveMyUserChanges()
        _Nls = Nothing
        ToolBase.ReleaseCOM(_EdgeAppEvents)
        _SEApplication = Nothing
        _ToolCommands = Nothing

        _IsInitialized = False
        Return True
    End Function

    Public Function GetCommandCount() As Integer Implements IPBUTool.GetCommandCount
        If _ToolCommands Is Nothing Then
            GetCommandCount = 0
        Else
            GetCommandCount = _ToolCommands.CommandDefinitions.Count
        End If
    End Function

    Public Function GetCommandText(ByVal i As Short) As String Implements IPBUTool.GetCommandText
        ' The index is not range-checked here, so callers must pass 0 to GetCommandCount minus 1.
        ' The same holds for the getters that follow.
        GetCommandText = _ToolCommands.CommandDefinitions(i).CommandText
    End Function

    Public Function GetCommandDescription(ByVal i As Short) As String Implements IPBUTool.GetCommandDescription
        GetCommandDescription = _ToolCommands.CommandDefinitions(i).CommandToolTip
    End Function

    Public Function GetCommandStatusBar(ByVal i As Short) As String Implements IPBUTool.GetCommandStatusBar
        GetCommandStatusBar = _ToolCommands.CommandDefinitions(i).CommandStatusText
    End Function

    Public Function GetCommandGroup(ByVal i As Short) As String Implements IPBUTool.GetCommandGroup
        GetCommandGroup = _ToolCommands.CommandDefinitions(i).CommandGroup
    End Function

    Public Function GetCommandIconFile(ByVal i As Short) As String Implements IPBUTool.GetCommandIconFile
        GetCommandIconFile = _ToolCommands.CommandDefinitions(i).CommandIcon
    End Function

    Public Function GetCommandStyle(ByVal i As Short) As Integer Implements IPBUTool.GetCommandStyle
        GetCommandStyle = _ToolCommands.CommandDefinitions(i).CommandStyle
    End Function

    Public Function GetHelpContext(ByVal i As Short) As Integer Implements IPBUTool.GetHelpContext
        ' Maps the zero-based command index to a one-based help context; for example, index 0
        ' gives context 1.
        GetHelpContext = i + 1
    End Function

    Public Function GetHelpFile(ByVal i As Short) As String Implements IPBUTool.GetHelpFile
        ' The same help file is returned for every index.
        GetHelpFile = _HelpFile
    End Function

    ''' <summary>
    ''' Each VALRETIA.Tool can have an online-help-file. Save the path in a member 
    ''' and set the path to the tool commands.
    ''' </summary>
    ''' <param name="HelpFile">Full qualified help file path.</param>
    ''' <remarks>The command line application starts a WinExec procedure with this path.</remarks>
    Public Sub SetHelpFile(ByVal HelpFile As String) Implements IPBUTool.SetHelpFile
        _HelpFile = HelpFile
        ' Pushed to the command table only after initialization, since the table may not exist
        ' before that. StartCommand applies it again anyway.
        If _IsInitialized Then
            _ToolCommands.HelpFile = _HelpFile
        End If
    End Sub

    ''' <summary>
    ''' The method starts the individual tool command with the given command index.
    ''' </summary>
    ''' <param name="CmdIndex">The command index</param>
    ''' <param name="SEDocument">The current SolidEdgeDocument</param>
    Public Sub StartCommand(ByVal CmdIndex As Short, ByRef SEDocument As Object) Implements IPBUTool.StartCommand
        If _TCModeOffline = False Then
            ' Refreshes the Teamcenter state before each command, unless offline mode is set.
            _TCConnection = SE_Teamcenter.GetTCState(_SEApplication)
        End If
        If _CommandsUnlocked Then
            ' A missing document shows a message and starts nothing.
            If SEDocument Is Nothing Then
                MsgBox("Keine Referenz auf SE Dokument")
                Exit Sub
            End If
            ' Recreated on demand, for example after TerminateTool has cleared it.
            If _ToolCommands Is Nothing Then _ToolCommands = New ToolCommands
            ' Indices at or above the command count are ignored without a message.
            If CmdIndex < _ToolCommands.CommandDefinitions.Count Then
                _ToolCommands.HelpFile = _HelpFile
                ' Clearing the queued post actions first means that AfterCommandRun only sees
                ' actions requested by this command.
                ToolBase.ToolPostActionInfo.ClearActions()
                _ToolCommands.StartCommand(CmdIndex)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Return a value that indicates the state of the current command.
    ''' </summary>
    ''' <param name="i"></param>
    ''' <returns>One from the enumerated values</returns>
    Public Function GetUpdatedUICommand(ByVal i As Short) As Integer Implements IPBUTool.GetUpdatedUICommand

        ' On every UI query, this refreshes the Teamcenter state, workspace, managed mode and
        ' connection message, then reports the command as enabled, whatever the index.
        Dim bIsManaged As Boolean = False
        _TCConnection = SE_Teamcenter.GetTCState(_SEApplication)
        _TCWorkspace = SE_Teamcenter.WorkspaceName
        _SEApplication.Get_Set_UseBiDM_SEOption(True, bIsManaged)
        _ManagedMode = GetManagedMode(_TCConnection, bIsManaged)
        _UnlockMessage = VALRETIA.SETool.DrawingFinder.ToolHelper.GetConnectMessage(_ManagedMode, _TCConnection, _TCWorkspace, _Nls)
        GetUpdatedUICommand = IPBUTool.cpBaseUIControlEnabled
    End Function


    ''' <summary>
    ''' Search the table of environments with the given environment category id.
    ''' </summary>
    ''' <param name="EnvCatid">Six caharacter string with env category id.</param>
    ''' <returns>A collection of CommandIDs or Nothing if not found.</returns>
    Public Function GetEnvironmentCommands(ByVal EnvCatid As String) As Collection(Of Integer) Implements IPBUTool.GetEnvironmentCommands
        ' Compares the lower-cased argument with Catid as stored, so only lower-case catids can
        ' match. Returns the first match, or Nothing.
        GetEnvironmentCommands = Nothing
        For Each item In _ToolCommands.Environments
            If EnvCatid.ToLower = item.Catid Then
                Return item.CommandIDs
            End If
        Next
    End Function

#End Region 'IPBUTool 

    Private Function GetManagedMode(Tc As SE_Teamcenter.ETCMode, BuildInOn As Boolean) As BaseModelInfo.EManagedMode
        ' die Policy nur dann checken, wenn TC off, standalone oder read only
        ' sonst wird direkt mit der Policy der Daten gearbeitet
        Dim myResult As BaseModelInfo.EManagedMode = BaseModelInfo.EManagedMode.Unmanaged
        ' Later checks overwrite earlier ones, giving the precedence Online or Concept, then
        ' Offline or Standalone, then BuildIn, then Unmanaged. For example, BuildIn on with Tc
        ' Offline gives TeamcenterOffline.
        If BuildInOn Then
            myResult = BaseModelInfo.EManagedMode.BuildIn
        End If
        If Tc = SE_Teamcenter.ETCMode.Offline Or Tc = SE_Teamcenter.ETCMode.Standalone Then
            myResult = BaseModelInfo.EManagedMode.TeamcenterOffline
        End If
        If Tc = SE_Teamcenter.ETCMode.Online Then
            myResult = BaseModelInfo.EManagedMode.TeamcenterLoggedIn
        ElseIf Tc = SE_Teamcenter.ETCMode.ConceptOnline Then
            myResult = BaseModelInfo.EManagedMode.TeamcenterConcept
        End If
        Return myResult
    End Function

    Private Sub GetAppVersion(SEAddin As SolidEdgeAddin)
        ' Failures are swallowed, leaving the version fields unchanged.
        Try
            _SolidEdgeVersion = SEAddin.SolidEdgeMainVersion
            _SolidEdgeMPack = SEAddin.SolidEdgeMaintenancePack
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Splits the Version string on dots into the main version (first part) and the maintenance
    ''' pack (third part); for example, "10.20.30" gives 10 and 30. A missing third part keeps the
    ''' pack at -1.
    ''' </summary>
    Private Sub GetAppVersion(Application As SolidEdgeFramework_VALRETIA.Application)
        Dim myVersion() As String = Application.Version.Split(CType(".", Char))
        _SolidEdgeVersion = -1
        _SolidEdgeMPack = -1
        If Application IsNot Nothing Then
            If myVersion.Length >= 0 Then _SolidEdgeVersion = CType(myVersion(0), Integer)
            If myVersion.Length >= 3 Then _SolidEdgeMPack = CType(myVersion(2), Integer)
        End If
    End Sub

    Private Function CheckSEVersion(Application As SolidEdgeFramework_VALRETIA.Application, TestVersion As Integer, MaxVersion As Integer) As Boolean
        Dim myMainVersion As Integer = 0
        Dim myResult As Boolean = False

        If Application Is Nothing Then Return myResult
        ' The first dot-separated part must be numeric, or CInt throws.
        myMainVersion = CInt(Application.Version.Split(CType(".", Char))(0))
        If TestVersion <> 0 Then
            myResult = myMainVersion = TestVersion
            If myResult = False Then logger.FatalFormat("Version of Solid Edge must be {0}", TestVersion)
        Else
            If myMainVersion <= MaxVersion Then
                myResult = True
            Else
                logger.FatalFormat("Highest supported version of Solid Edge is {0}", MaxVersion)
            End If
        End If
        Return myResult
    End Function

    Private Function SetMyLanguage(ByVal Culture As String) As String
        ' The path is cleared before AppName and the new path are set, then the culture is
        ' applied. If NLS reports an error, the culture falls back to en-US, and the effective
        ' language is returned.
        _Nls.LangFilePath = ""
        _Nls.AppName = "DftMgr"
        _Nls.LangFilePath = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
        _Nls.Language = Culture
        If _Nls.LastError <> "" Then
            _Nls.Language = "en-US"
        End If
        SetMyLanguage = _Nls.Language

    End Function

    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)
        Dim ErrorMessage As String = ""
        ' RC 0 means no error. Codes 1 to 3 name the failing key, substitution or value; any other
        ' code shows an empty message. FoundError is set for every nonzero code.
        If RC = 0 Then Exit Sub
        If RC = 1 Then
            ErrorMessage = "Key: " + Tip + " not found"
        ElseIf RC = 2 Then
            ErrorMessage = "Substitute error: " + Tip
        ElseIf RC = 3 Then
            ErrorMessage = "Value error: " + Tip
        End If
        MsgBox(ErrorMessage, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "DftMgr")
        FoundError = True
    End Sub


    Private Sub EdgeAppEvents_BeforeCommandRun(ByVal theCommandID As Integer) Handles _EdgeAppEvents.BeforeCommandRun
        ' Lets the post-action info record which command is about to run, so that AfterCommandRun
        ' can decide whether post actions are needed.
        ToolBase.ToolPostActionInfo.BeforeCommandRun(theCommandID)
    End Sub

    Private Sub EdgeAppEvents_AfterCommandRun(ByVal theCommandID As Integer) Handles _EdgeAppEvents.AfterCommandRun
        Dim oDocs As Object = Nothing
        ' Opens each queued draft with alerts off. The inner Finally releases the Documents object
        ' and restores alerts even if an Open fails, and the outer Finally clears the queue so the
        ' drafts are not opened again.
        If ToolBase.ToolPostActionInfo.IsPostActionsNeeded(theCommandID) Then
            Try
                If SEApplication IsNot Nothing Then
                    oDocs = SEApplication.Documents
                    SEApplication.DisplayAlerts = False
                    Try
                        For Each item In ToolBase.ToolPostActionInfo.DraftsToOpen
                            oDocs.Open(item)
                        Next
                    Finally
                        ToolBase.ReleaseCOM(oDocs)
                        SEApplication.DisplayAlerts = True
                    End Try
                End If
            Finally
                ToolBase.ToolPostActionInfo.ClearActions()
            End Try
        End If
    End Sub

End Class

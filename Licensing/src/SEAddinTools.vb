Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Linq
Imports System.Text
Imports System.Windows.Forms
Imports ELicenseStatus = Licensing.ILicenseProvider.ELicenseStatus
Imports Licensing.InternetHelper
Imports VALRETIA.Framework.Text.NLS
Imports VALRETIA.Framework.Constants
Imports VALRETIA.Framework.FileIO
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFramework_VALRETIA.SeConstants


''' <summary>
''' Holds the tools found under the Tools folder in a list sorted by key. Licensed tools are keyed
''' by their ToolIndex, below 100. Free tools (ToolIndex 0) get keys 100 to 199 in the order they
''' are found.
''' </summary>
Friend Class SEAddinTools

#Region "Class Level Variables"
    Private ReadOnly _Logger As log4net.ILog = log4net.LogManager.GetLogger(Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    ''' <summary>
    ''' ReadTools never adds a licensed tool with a key of 100 or more, and never adds a key of 200
    ''' or more.
    ''' </summary>
    Private _ToolInfoList As SortedList(Of Integer, SEAddinToolInfo)

    Private ReadOnly _TestMode As Boolean
    Private _LicenseProvider As ToolLicenseProvider
    Private _CultureInfos As ToolCultureInformation
    Private _GlobalPathInfos As ToolGlobalPath
    Private _ToolHelp As ToolHelp
    Private _ToolVersionInfo As ToolVersionInfo

    Private _ToolBaseURL As String = ""
    Private _ToolBasePath As String
    Private _ToolPath As String
    Private _AnyToolEnabled As Boolean
    ''' <summary>
    ''' LoadSETools resets this to 0, and only IntializeTools counts it again.
    ''' </summary>
    Private _ToolsThatNeedLicensesCount As Integer

    Private ReadOnly _SEVersion As Version
    Private ReadOnly _SetupVersion As Version
    Private _ToolErrors As String = ""
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Default Constructor
    ''' </summary>
    Private Sub New()
        _ToolInfoList = New SortedList(Of Integer, SEAddinToolInfo)
        _ToolErrors = ""
        _AnyToolEnabled = False
        _CultureInfos = New ToolCultureInformation
        _SetupVersion = New Version
        Try
            ' A major version of 0 means the Solid Edge version could not be read, because
            ' GetCurrentSEVersion returns 0.0 on any failure. In that case the rest of setup is
            ' skipped and SetupVersion stays 0.0.
            _SEVersion = GetCurrentSEVersion()
            If _SEVersion.Major = 0 Then
                Exit Sub
            End If
            ToolsPreferences.CurrentSEVersion = _SEVersion
            _SetupVersion = ToolRegistryHelper.GetVersionOfToolsSetup(SEVersion)
            If _SetupVersion Is Nothing Then
                _SetupVersion = New Version
            End If
            If SEMainVersion = 0 Then
                Throw New InvalidProgramException("Solid Edge not found!")
            End If

        Catch pEx As Exception
            Console.WriteLine("Failed to read Solid Edge version.")
            _Logger.Error("Failed to read Solid Edge version.")

        End Try

    End Sub

    Public Sub New(ByVal startPath As String, ByVal testMode As Boolean)
        ' First do the default initializations
        Me.New()
        ' Without a Solid Edge version, every other field stays Nothing, including _ToolPath.
        ' LoadSETools then returns at once, because VB compares Nothing as equal to "".
        If _SEVersion.Major = 0 Then
            Exit Sub
        End If
        GetToolsBaseURL()

        _TestMode = testMode
        _Logger.Info($"Addin Test Mode = {_TestMode}")

        _ToolPath = ToolPath
        ' GetToolBasePath writes _ToolPath through its ByRef parameter. Both paths are "" when
        ' startPath does not exist.
        _ToolBasePath = GetToolBasePath(startPath, _ToolPath)
        ' A missing folder is only recorded here, and construction carries on with an empty base
        ' path.
        If ToolBasePath = "" Then
            _ToolErrors = $"Tools directory not found: {startPath}"
        End If
        ' get the culture information first
        _CultureInfos = New ToolCultureInformation(SEVersion)

        _GlobalPathInfos = New ToolGlobalPath(ToolBasePath, SEMainVersion, _TestMode)

        _ToolVersionInfo = New ToolVersionInfo(ToolsBaseURL)

        _ToolHelp = New ToolHelp(Path.Combine(ToolBasePath, "Docs"), ToolsBaseURL, SEVersion, SetupVersion,
                                 CultureInfos.Culture, CultureInfos.DefaultCulture)

    End Sub

#End Region

#Region "Public Properties"
    Public ReadOnly Property Tools As List(Of SEAddinToolInfo)
        Get
            ' A new list is built on each call, in ascending key order. Adding or removing items
            ' in it does not change the tools held here.
            Return _ToolInfoList.Values.ToList()
        End Get
    End Property
    Public ReadOnly Property Count As Integer
        Get
            Return _ToolInfoList.Count
        End Get
    End Property
    Public ReadOnly Property LicenseProvider As ToolLicenseProvider
        Get
            Return _LicenseProvider
        End Get
    End Property
    Public ReadOnly Property CultureInfos As ToolCultureInformation
        Get
            Return _CultureInfos
        End Get
    End Property
    Public ReadOnly Property GlobalPathInfos As ToolGlobalPath
        Get
            Return _GlobalPathInfos
        End Get
    End Property

    Public ReadOnly Property ToolHelp As ToolHelp
        Get
            Return _ToolHelp
        End Get
    End Property

    Public ReadOnly Property ToolVersionInfo As ToolVersionInfo
        Get
            Return _ToolVersionInfo
        End Get
    End Property

    Public ReadOnly Property ToolBasePath As String
        Get
            Return _ToolBasePath
        End Get
    End Property

    Public ReadOnly Property ToolPath As String
        Get
            Return _ToolPath
        End Get
    End Property

    ''' <summary>
    ''' False: No active tool
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property AnyToolEnabled As Boolean
        Get
            Return _AnyToolEnabled
        End Get
    End Property
    Friend ReadOnly Property ToolsThatNeedLicensesCount As Integer
        Get
            Return _ToolsThatNeedLicensesCount
        End Get
    End Property

    Friend ReadOnly Property ToolsLicensedCount As Integer
        Get
            ' Only tools that need a license are counted, so free tools never add to it.
            Return (From Tool In Tools Where Tool.IsLicensed = True And Tool.NeedsLicense = True).Count
        End Get
    End Property

    ''' <summary>
    ''' Return SE Major versioin 27, 28,...
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SEMainVersion As Integer
        Get
            Return SEVersion.Major
        End Get
    End Property

    Public ReadOnly Property SEVersion As Version
        Get
            Return _SEVersion
        End Get
    End Property
    Public ReadOnly Property SetupVersion As Version
        Get
            Return _SetupVersion
        End Get
    End Property
    Public ReadOnly Property ToolErrors As String
        Get
            Return _ToolErrors
        End Get
    End Property
#End Region

#Region "Friend Metods"
    ''' <summary>
    ''' 1. Read tools from the Tools folder
    ''' 2. Load them into the ToolInfoList, also build list of "unique" tools
    '''    e.g. a non-licensed tool can never overide a licensed Version
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub LoadSETools()
        _ToolsThatNeedLicensesCount = 0
        If _ToolPath = "" Then
            Exit Sub
        End If
        If _TestMode Then
            ' Test mode lowers this logger's level to Debug so the Debug calls below are written.
            ' The cast needs log4net's hierarchy repository.
            CType(_Logger.Logger, log4net.Repository.Hierarchy.Logger).Level = log4net.Core.Level.Debug
        End If
        _Logger.Info("Read tools...")
        If _TestMode Then
            _Logger.Info("Look for Tools in: " & ToolPath)
        End If
        ' load tools
        ' if this is not the first start of SE, then   the tools list is not empty,
        ' so, first empty the ToolInfoList
        If Count Then
            ClearToolLists()
        End If
        ' read tools
        _ToolErrors = ReadTools(CultureInfos.Culture, True, _TestMode)

        _Logger.Info(Count.ToString() & " tools found.")

        If _ToolErrors <> "" Then
            _Logger.Warn("Errors: " & _ToolErrors)
        End If

    End Sub

    ''' <summary>
    ''' Assign the requested licenses to each tool
    ''' if Licence provider = nothing, reset all licenses
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub AssignToolLicenses(ByVal LicProvider As ILicenseProvider)
        _Logger.Info("Assign licenses...")
        ' LicProvider must be a ToolLicenseProvider or Nothing. Any other ILicenseProvider throws
        ' InvalidCastException here, before any status changes.
        _LicenseProvider = CType(LicProvider, ToolLicenseProvider)
        ' exit when no license provider
        If LicProvider Is Nothing Then
            ' With no provider, only tools that need a license are reset to Unknown, and
            ' LicenseProvider is left as Nothing.
            ClearToolLicenses()
            Exit Sub
        End If

        For Each Tool In Tools
            If Tool.NeedsLicense Then
                With Tool.SEToolInfo
                    ' The tool's SE version is requested as major.minor, e.g. a ToolSEVersion of
                    ' 112 is requested as 112.0.
                    Dim LicResult = LicProvider.RequestLicense(.ToolIndex, .ToolShortName, .ToolGUID,
                                    New Version(.ToolSEVersion, 0))
                    Tool.SetLicenseStatus(LicResult)
                End With
            Else
                Tool.SetLicenseStatus(ELicenseStatus.LicenseNotNeeded)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Initialize the tools and count the active tools
    ''' </summary>
    ''' <param name="SEAppl">Not used when Not doIntializeTools</param>
    ''' <param name="SEAddin">Not used when Not doIntializeTools</param>
    ''' <param name="localization">NLS object</param>
    ''' <remarks></remarks>
    Friend Sub IntializeTools(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application,
                ByVal SEAddin As ISEAddInEx, ByVal doIntializeTools As Boolean,
                ByVal localization As VALRETIA.Framework.Text.NLS)
        _Logger.Info("InitTools...")
        Dim ActiveToolCount As Integer = 0
        ' Recounted from scratch over all tools, whether enabled or not.
        _ToolsThatNeedLicensesCount = 0
        For Each ToolInfo In _ToolInfoList.Values
            If ToolInfo.NeedsLicense Then _ToolsThatNeedLicensesCount += 1
            ' Only enabled tools are initialized, and none at all when doIntializeTools is False.
            If doIntializeTools And ToolInfo.Enabled Then
                _Logger.Debug($"Do Initialize Tool [{ToolInfo.SEToolInfo.ToolName}]")
                ToolInfo.DoInitialize(SEAppl, SEAddin, GlobalPathInfos.PreferencesPath, ToolHelp.LocalHelpPath)
                If Not ToolInfo.IsInitialized Then
                    _Logger.Warn(GetNlsWithDefault(localization, "ToolsAddin.ToolInitFail",
                                  "Init failed: ", ToolInfo.SEToolInfo.ToolName))
                    ' One modal box is shown per failed tool, and the loop waits until the user
                    ' closes it.
                    MsgBox(GetNlsWithDefault(localization, "ToolsAddin.ToolInitFail", "Init failed: ",
                                  ToolInfo.SEToolInfo.ToolName), MsgBoxStyle.OkOnly,
                                  My.Application.Info.ProductName)
                End If
                'disabled tools will be treated in the Logging function
            End If
            _Logger.Info(ToolInfo.Report())

            If Not ToolInfo.Enabled Then
                _Logger.Debug(ToolInfo.SEToolInfo.ToolShortName & " is disabled")
            Else
                ' This is only ever set to True here, and nothing in this class resets it after
                ' construction. A later call with every tool disabled therefore still reports
                ' True.
                _AnyToolEnabled = True
                If ToolInfo.IsInitialized Then
                    ' Only enabled tools that initialized are counted; a failed tool still sets
                    ' AnyToolEnabled.
                    ActiveToolCount += 1
                End If
                _Logger.Debug(ToolInfo.SEToolInfo.ToolShortName & " has " & ToolInfo.CommandCount & " commands, Init " &
                              IIf(ToolInfo.IsInitialized, "OK", "failed"))
                If ToolInfo.ToolGlobalPrefTypes.Count > 0 Then
                    _Logger.Debug(" -- Global Preference Types: ")
                    For Each prefType As Type In ToolInfo.ToolGlobalPrefTypes
                        _Logger.Debug(" --> " & prefType.Name)
                    Next
                End If
            End If

        Next
        If Not AnyToolEnabled Then
            _Logger.Warn("No tool enabled!") ' we cant produce a ribbon, so better use the displayed warning
        End If
        _Logger.Info($"Found {ActiveToolCount} active tools")
    End Sub

    ''' <summary>
    ''' Free tools keep LicenseNotNeeded; only tools that need a license go back to Unknown.
    ''' </summary>
    Friend Sub ClearToolLicenses()
        For Idx As Integer = 0 To Tools.Count() - 1
            If Tools(Idx).NeedsLicense Then
                Tools(Idx).SetLicenseStatus(ELicenseStatus.Unknown)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Refreshes the status od all tools for the given SE version
    ''' </summary>
    ''' <param name="ThisVersion">Solid Edge Version</param>
    ''' <remarks></remarks>
    Friend Sub RefreshAllEnabled(ByVal ThisVersion As Integer)
        ' Re-reads each tool's enabled state, in key order.
        For Idx As Integer = 0 To _ToolInfoList.Count - 1
            _ToolInfoList.Values(Idx).GetEnabled()
        Next
    End Sub

    ''' <summary>
    ''' Recreate a hashcode allplaying the enabled and active tools
    ''' </summary>
    ''' <param name="ForceUpdate">Do not create a hashcode; Return the actual time</param>
    ''' <returns>Hachcode string of relevant settings for each active and enabled tool</returns>
    ''' <remarks></remarks>
    Friend Function GetToolsHashCode(ByVal ribbonTabName As String, ByVal ForceUpdate As Boolean) As Integer
        ' The code changes when the ribbon tab name changes, or when an enabled tool's GUID,
        ' commands, groups, icons, styles or texts change. String.GetHashCode can differ between
        ' 32- and 64-bit processes and framework builds, so only compare codes from the same
        ' runtime.
        _Logger.Debug("Get Tools Hash (" & ribbonTabName & ")")
        Dim code As Integer
        Dim hash As New Text.StringBuilder
        If ForceUpdate Then
            ' The current time, to the second, gives a code unrelated to the tools. Two calls
            ' within the same second return the same code.
            hash.Append(Now.ToString)
            code = hash.ToString.GetHashCode()
        Else
            hash.Append(ribbonTabName)
            ' loop through all tools and get individual info concerning the ribbon
            If _TestMode Then
                _Logger.Debug($"{_ToolInfoList.Count} Tools ")
            End If
            For i As Integer = 0 To _ToolInfoList.Count - 1
                Dim tool = _ToolInfoList.Values(i)
                If tool.Enabled Then
                    Try
                        If _TestMode Then
                            _Logger.Debug($"{tool.SEToolInfo.ToolGUID}: {tool.SEToolInfo.ToolShortName}")
                        End If
                        hash.Append(tool.SEToolInfo.ToolGUID)
                        ' The command lists are all read with the same index. A shorter Groups,
                        ' Icons or text list, or a Nothing entry, throws. The catch below then
                        ' keeps whatever part of this tool was already appended.
                        For j = 0 To tool.Commands.Count - 1
                            hash.Append(tool.Commands(j))
                            hash.Append(tool.Groups(j))
                            hash.Append(tool.Icons(j))
                            hash.Append(tool.CommandStyles(j).ToString)
                            hash.Append(tool.StatusBarTexts(j).ToString)
                            hash.Append(tool.ToolTipTexts(j).ToString)
                        Next
                    Catch pEx As Exception
                        ' The failing tool is logged by its position rather than its name, and the
                        ' remaining tools are still hashed.
                        _Logger.Error($"Get Tool info ({i}) failed.")

                    End Try
                End If
            Next
            code = hash.ToString.GetHashCode()
        End If
        Return code
    End Function

    ''' <summary>
    ''' Use an existing NLS object
    ''' Try to load the resx from LocalizationDirectory (e.g. an Addins Local folder)
    ''' </summary>
    ''' <param name="NlsIn"></param>
    ''' <param name="NlsKey">Name of the NLS ResourceKey in the assembly root</param>
    ''' <param name="DefaultText">Not localized text in case resx can not be found</param>
    ''' <returns>The NLS text when found, or default text or key</returns>
    ''' <remarks></remarks>
    Friend Function GetNlsWithDefault(ByVal NlsIn As VALRETIA.Framework.Text.NLS,
        ByVal NlsKey As String, ByVal DefaultText As String, ByVal PString1 As String, ByVal PString2 As String) As String
        ' DefaultText is used only when there is no NLS object. A lookup error (ErrorCode > 0)
        ' returns NlsKey itself.
        If NlsIn Is Nothing Then
            Return DefaultText
        End If

        Dim ErrorCode As Integer
        Dim myNlsString As String = NlsIn.GetNLString(NlsKey, ErrorCode, PString1, PString2)

        If ErrorCode > 0 Then
            Return NlsKey
        Else
            Return myNlsString
        End If
    End Function

    Friend Function GetNlsWithDefault(ByVal NlsIn As VALRETIA.Framework.Text.NLS,
                ByVal NlsKey As String, ByVal DefaultText As String, ByVal PString As String) As String
        ' The missing second parameter is passed on as "".
        Return GetNlsWithDefault(NlsIn, NlsKey, DefaultText, PString, "")
    End Function

    Friend Function GetNlsWithDefault(ByVal NlsIn As VALRETIA.Framework.Text.NLS,
                ByVal NlsKey As String, ByVal DefaultText As String) As String
        ' Both missing parameters are passed on as "".
        Return GetNlsWithDefault(NlsIn, NlsKey, DefaultText, "")
    End Function

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Empty the local ToolInfo list
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ClearToolLists()
        _ToolInfoList.Clear()
    End Sub

    ''' <summary>
    ''' Get current SE major version
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Use SEVersion.Major for the main version number,
    ''' Use SEVersion.Build for the release (2019r1 = 105, r2 = 106,...</remarks>
    Private Function GetCurrentSEVersion() As Version
        ' Any failure, whether creating the COM object or parsing, yields 0.0, which the
        ' constructor treats as Solid Edge not found.
        Dim app As SolidEdgeInstallData_VALRETIA.SEInstallData = Nothing
        Dim seVer As Version = Nothing
        Try
            app = New SolidEdgeInstallData_VALRETIA.SEInstallDataClass()
            ' premium 112.0 Metric English
            Dim verString As String = app.GetVersion()
            If verString.Contains(" ") Then
                verString = verString.Substring(0, verString.IndexOf(CChar(" ")))
            End If
            ' Version is e.g. 112.0.105.1
            seVer = New Version(verString)

        Catch ex As Exception
            seVer = New Version
        Finally
            If app IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(app) Then
                ' The COM object is released on both success and failure, so it is not held until
                ' garbage collection.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(app)
                app = Nothing
            End If
        End Try

        Return seVer
    End Function

    ''' <summary>
    ''' Try to get the addin path where the Tools directory is in
    ''' Returns "" when not found
    ''' </summary>
    ''' <param name="startPath">Path of the ToolsAddin.dll</param>
    ''' <param name="toolsPath">Returns "" when not a valid tool path</param>
    ''' <returns>Base folder of the Tools directory</returns>
    ''' <remarks></remarks>
    Private Function GetToolBasePath(ByVal startPath As String, ByRef toolsPath As String) As String
        toolsPath = ""
        Dim toolBasePath As String = ""
        If Not Directory.Exists(startPath) Then
            Return ""
        End If

        ' This check ignores case. For ...\Addin\Tools the base is ...\Addin. For ...\Addin, the
        ' Tools folder is taken to be ...\Addin\Tools, without checking that it exists.
        If Path.GetFileName(startPath).ToLower() = "tools" Then
            ' check if we are in debug mode
            toolBasePath = Directory.GetParent(startPath).FullName
            toolsPath = startPath
        Else
            toolBasePath = startPath
            toolsPath = Path.Combine(startPath, "Tools")
        End If

        Return toolBasePath
    End Function

    Private Sub GetToolFiles(ByVal startDir As String, ByVal fileList As Collection(Of String))
        If _TestMode Then
            _Logger.Debug(Reflection.MethodBase.GetCurrentMethod().Name)
        End If
        Try
            ' All subfolders are searched. A missing Tools folder ends in the catch below, with a
            ' message box.
            For Each foundFile As String In My.Computer.FileSystem.GetFiles(startDir,
                                                                            FileIO.SearchOption.SearchAllSubDirectories,
                                                                            "*.dll")
                ' Skips any path containing "interop" in a folder or file name, ignoring case.
                If Not foundFile.ToLower.Contains("interop") Then
                    fileList.Add(foundFile)
                End If
            Next
        Catch ex2 As Exception
            _Logger.Error("Tools directory?")
            MsgBox("Tools directory? " & vbCrLf & ex2.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' 1. read (subfolders of) the tools folder for .dll files
    '''        Add tools that are not already in the list (by short name),
    '''        free tools (Toolindex = 0) get a key from 100 on,
    '''        tools with the same toolindex only with a newer SE version
    ''' 2. return the load errors
    ''' </summary>
    ''' <param name="Culture">Culture e.g. us-en, nl-nl</param>
    ''' <param name="UseExactType">False: First match will do</param>
    ''' <param name="testMode">Try Hook Attach when not testMode</param>
    ''' <returns>Load errors, or "" when none</returns>
    ''' <remarks>Use Solid Edge version 107 or higher</remarks>
    Private Function ReadTools(ByVal Culture As String, ByVal UseExactType As Boolean, testMode As Boolean) As String

        Dim LoadErrors As String = ""
        Dim ToolInfo As SEAddinToolInfo
        If _TestMode Then
            _Logger.Debug(Reflection.MethodBase.GetCurrentMethod().Name)
        End If
        If _ToolPath = "" Then
            ' the tools folder was not found yet
            LoadErrors = "Directory not set"
            Return LoadErrors
        End If

        ' read all tool files and return an array of Folders with Tools
        Dim toolFiles = New Collection(Of String)
        GetToolFiles(_ToolPath, toolFiles)

        _Logger.Info("Tools Path: " & _ToolPath & ", found " & toolFiles.Count & " files")

        'set the static class variables for SEAddInTools
        SEAddinToolInfo.UseExactType = UseExactType
        SEAddinToolInfo.CurrentSEVersion = SEVersion.Major

        ' Starting at 99 means the first free tool gets key 100.
        Dim ToolKey As Integer = 99

        ' Files are taken in search order. When two files carry the same short name, the first one
        ' found is kept and the other is reported.
        For Each foundFile In toolFiles
            ToolInfo = New SEAddinToolInfo(foundFile, Culture, testMode)
            ' skip non-addin tools
            If Not ToolInfo.IsAddinTool Then Continue For
            ' add only toolinfo's not already in the ToolInfoList
            If ToolInfo.SEToolInfo.ToolShortName = "" Then
                ' A tool without a short name is reported and never added.
                LoadErrors &= vbCrLf & $"Tool {ToolInfo.AsmName}, Index {ToolInfo.SEToolInfo.ToolIndex} no tool name found, file = {foundFile} "
            Else
                ' Matching is by short name across all keys, so a licensed tool and a free tool
                ' can never share a name.
                Dim SearchedToolInfo = _ToolInfoList.Values.Where(
                        Function(T) (T.SEToolInfo.ToolShortName = ToolInfo.SEToolInfo.ToolShortName)).FirstOrDefault()
                If SearchedToolInfo IsNot Nothing Then
                    ' This tool is already in the list
                    If ToolInfo.SEToolInfo.ToolIndex = 0 Then
                        LoadErrors &= vbCrLf & """" & ToolInfo.SEToolInfo.ToolShortName & """ double tool name, file: " & foundFile & "(" & SearchedToolInfo.AsmName & ")"
                    Else
                        LoadErrors &= vbCrLf & """" & ToolInfo.SEToolInfo.ToolShortName & """ double licensed tool name, file: " & foundFile & "(" & SearchedToolInfo.AsmName & ")"
                    End If
                Else
                    ' first refresh the enabled state
                    ToolInfo.GetEnabled()
                    If ToolInfo.SEToolInfo.ToolIndex = 0 Then
                        ToolKey += 1
                        ' Keys 100 to 199 allow 100 free tools. The 101st and later are reported
                        ' rather than added, although ToolKey keeps rising.
                        If ToolKey >= 200 Then
                            LoadErrors &= vbCrLf & $"Number of free tools exceeds 100: {ToolInfo.SEToolInfo.ToolShortName}"
                        Else
                            ToolInfo.ToolKeyIndex = ToolKey
                            _ToolInfoList.Add(ToolKey, ToolInfo)
                        End If
                    ElseIf ToolInfo.SEToolInfo.ToolIndex < 100 Then
                        ' Licensed tools use their ToolIndex as key, so two different tools with
                        ' the same index cannot both load.
                        Dim ToolIndex As Integer = ToolInfo.SEToolInfo.ToolIndex
                        If Not _ToolInfoList.ContainsKey(ToolIndex) Then
                            ' not yet in the list
                            _ToolInfoList.Add(ToolIndex, ToolInfo)
                        ElseIf ToolInfo.SEToolInfo.ToolShortName = _ToolInfoList(ToolIndex).SEToolInfo.ToolShortName Then
                            ' The same tool is already in the list
                            ' keep the latest version with equal Toolindex and keys; as registered by SE only keep new versions
                            If ToolInfo.SEToolInfo.ToolSEVersion > _ToolInfoList(ToolIndex).SEToolInfo.ToolSEVersion Then
                                _ToolInfoList.Remove(ToolIndex)
                                _ToolInfoList.Add(ToolIndex, ToolInfo)
                            ElseIf ToolInfo.SEToolInfo.ToolSEVersion = _ToolInfoList(ToolIndex).SEToolInfo.ToolSEVersion Then
                                LoadErrors &= vbCrLf &
                                    $"Tool {ToolInfo.AsmName} already loaded with same name and version = {_ToolInfoList(ToolIndex).AsmName}, file {foundFile} "
                            End If
                        Else
                            ' another tool is already in the list
                            LoadErrors &= vbCrLf &
                                $"Tool {ToolInfo.AsmName} already loaded with same index, found tool = {_ToolInfoList(ToolIndex).AsmName}, file = {foundFile} "
                        End If
                    Else
                        ' Wrong tool index (too large)
                        LoadErrors &= vbCrLf &
                            $"Tool {ToolInfo.AsmName} wrong tool index = {ToolInfo.SEToolInfo.ToolIndex}, file = {foundFile} "
                    End If
                End If
            End If
        Next
        Return LoadErrors

    End Function
#End Region

#Region "Dictionary accessors"

    ''' <summary>
    '''   Return whether the tool info with the given key exists
    ''' </summary>
    ''' <param name="ToolKey">Tool key</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ContainsKey(ByVal ToolKey As Integer) As Boolean
        Return _ToolInfoList.ContainsKey(ToolKey)
    End Function

    Public Function IndexOfKey(ByVal ToolKey As Integer) As Integer
        ' Returns -1 for an unknown key.
        Return _ToolInfoList.IndexOfKey(ToolKey)
    End Function
    Public Function Item(ByVal ToolKey As Integer) As SEAddinToolInfo
        ' Throws KeyNotFoundException for an unknown key.
        Return _ToolInfoList.Item(ToolKey)
    End Function

    <Obsolete("Use GetKey() instead")>
    Public Function Keys(ByVal index As Integer) As Integer
        Return _ToolInfoList.Keys(index)
    End Function

    Public Function GetKey(ByVal index As Integer) As Integer
        ' index is a position in ascending key order, from 0 to Count - 1, not a tool key.
        Return _ToolInfoList.Keys(index)
    End Function

    Public Function Values(ByVal index As Integer) As SEAddinToolInfo
        Return _ToolInfoList.Values(index)
    End Function


#End Region

End Class

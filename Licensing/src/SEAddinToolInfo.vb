' Loads a tool add-in assembly from a file path, finds its exported tool-info and tool classes by
' simple type name, creates both, and wraps them with version, license and enable state for the
' add-in host. The constructor runs GetToolObject, then builds SEToolProperties from the shared
' CurrentSEVersion and UseExactType, and casts the tool to one of three interface versions chosen
' by ToolInterfaceVersion. DoInitialize must follow construction: it initializes the tool once
' through its version-specific call, then fills the parallel command lists with one entry per
' command index. Enable state combines the tool's target SE version, a per-tool registry value
' read or written by GetEnabled and SetEnabled, and SetLicenseStatus, which turns a tool off
' unless its license is available or not needed.
Option Explicit On

Imports Microsoft.Win32
Imports VALRETIATool
Imports VALRETIATool.VALRETIAToolInterfaces
Imports System.Reflection
Imports System.Windows.Forms
Imports System.ComponentModel

Imports SolidEdgeFramework_VALRETIA
Imports System.Runtime.InteropServices
Imports System.ComponentModel.Design

Friend Class SEAddinToolInfo

#Region "Private Fields"

    ''' <summary>
    ''' Fallback values that AddToolDefaultOnError puts into the command lists when a command's
    ''' details cannot be read from the tool.
    ''' </summary>
    Const DEFAULT_TEXT = "?"
    Const DEFAULT_ICON = "Wolke.png"
    Const DEFAULT_STYLE = 5  'msoButtonIconAndCaption
    Const DEFAULT_HELP_CONTEXT = 1

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Registry sub-key and value name used to build "Version {n}\Tools\{ToolShortName}" and to
    ''' store each tool's enabled flag as a Boolean string.
    ''' </summary>
    Const REG_KEY_TOOLS = "Tools"
    Const REG_VAL_TOOL_ENABLED = "Enabled"

    ''' <summary>
    ''' either SolidEdge 5.0,6.0,6.1 or SolidEdge.19
    ''' </summary>
    ''' <remarks></remarks>
    Friend Const VALRETIA_TOOL_INFO_INTERFACE_NAME As String = "VALRETIAToolInfo"
    ''' <summary>
    ''' either SolidEdge 5.0,6.0,6.1 or SolidEdge.19
    ''' </summary>
    ''' <remarks></remarks>
    Friend Const VALRETIA_TOOL_INTERFACE_NAME As String = "VALRETIATool"

    ''' <summary>
    ''' Category names that mark an exported class as a global preferences class; the hidden variant
    ''' puts the type in the hidden list, which has no display name.
    ''' </summary>
    Friend Const GLOBAL_PREF_CLASS_CAT As String = "VALRETIAToolGlobalPreferences"
    Friend Const GLOBAL_PREF_CLASS_HIDDEN_CAT As String = "VALRETIAToolGlobalHiddenPreferences"

#End Region 'Private Fields


#Region "Tool Info"

    ''' <summary>
    ''' Shared by every instance and passed into SEToolProperties by the constructor, so it must be
    ''' set before tools are loaded. While it stays 0, GetEnabled reports disabled and SetEnabled
    ''' changes only the in-memory flag.
    ''' </summary>
    Private Shared _CurrentSEVersion As Integer = 0
    Private Shared _UseExactType As Boolean = True


    ''' <summary>
    ''' currently selected Solid Edge Version
    ''' </summary>
    ''' <value>integer</value>
    ''' <returns>returns  integer</returns>
    ''' <remarks>
    ''' current SE version as integer
    '''  eg 110 for seVersionNumber.seVersion2023 , 
    ''' </remarks>
    Public Shared Property CurrentSEVersion() As Integer
        Get
            Return _CurrentSEVersion
        End Get
        Set(ByVal value As Integer)
            _CurrentSEVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Shared flag that the constructor passes on to SEToolProperties. It is read only at
    ''' construction time, so changing it affects only tools created afterwards.
    ''' </summary>
    Public Shared Property UseExactType() As Boolean
        Get
            Return _UseExactType
        End Get
        Set(ByVal useExact As Boolean)
            _UseExactType = useExact

        End Set
    End Property

    Public ReadOnly Property IsAddinTool() As Boolean
        Get
            Return _IsAddinTool
        End Get
    End Property

    Public ReadOnly Property SEToolInfo() As SEToolProperties
        Get
            Return _SEToolInfo
        End Get
    End Property

    Public ReadOnly Property AsmName() As String
        Get
            Return _AsmName
        End Get
    End Property

    Public ReadOnly Property AsmVersion() As String
        Get
            Return _AsmVersion
        End Get
    End Property

    Public ReadOnly Property AsmVersionNumber() As String
        Get
            Dim vNr As String
            Try
                vNr = _AsmVersion.Split(","c)(1).Split("="c)(1)
            Catch ex As Exception
                vNr = ""
            End Try
            Return vNr
        End Get
    End Property

    Public ReadOnly Property FileVersion() As String
        Get
            Return _FileVersion
        End Get
    End Property

    ''' <summary>
    ''' get/set tool location in Registry which adressed Text and icon resources
    ''' </summary>
    ''' <value>1,2,3,etc.</value>
    ''' <returns>1,2,3, etc.</returns>
    ''' <remarks> use value from ToolInfo.toolIndex if available,
    ''' otherwise use the toolinfo value or the current toolindex</remarks>
    <Obsolete>
    Public Property ToolKeyIndex() As Integer
        Get
            ' Prefers the tool's ToolIndex when it is positive. Example: ToolIndex 3 returns 3
            ' whatever ToolKeyIndex holds, while ToolIndex 0 returns the stored ToolKeyIndex.
            If (SEToolInfo.ToolIndex > 0) Then
                Return SEToolInfo.ToolIndex
            Else
                Return SEToolInfo.ToolKeyIndex
            End If
        End Get
        Set(ByVal idx As Integer)
            ' Writes only when ToolIndex is exactly 0. A positive or negative ToolIndex leaves
            ' ToolKeyIndex unchanged.
            If SEToolInfo.ToolIndex = 0 Then SEToolInfo.ToolKeyIndex = idx
        End Set
    End Property

    Public ReadOnly Property ToolHelpFile() As String
        Get
            Return _ToolHelpFile
        End Get
    End Property

    Public ReadOnly Property Enabled() As Boolean
        Get
            ' A ToolSEVersion of 0 means the tool is valid for every SE version. Otherwise the
            ' stored flag counts only when the current version matches; for example, ToolSEVersion
            ' 110 with CurrentSEVersion 111 returns False.
            If SEToolInfo.ToolSEVersion = 0 Or CurrentSEVersion = SEToolInfo.ToolSEVersion Then
                Return _Enabled
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property NeedsLicense As Boolean
        Get
            ' Only tools with a positive ToolIndex need a license, so tools without one always
            ' count as licensed in IsLicensed.
            Return SEToolInfo.ToolIndex > 0
        End Get
    End Property

    Public ReadOnly Property LicenseStatus As ILicenseProvider.ELicenseStatus
        Get
            Return _LicenseStatus
        End Get
    End Property

    Public ReadOnly Property IsLicensed As Boolean
        Get
            If NeedsLicense Then
                Return LicenseStatus = ILicenseProvider.ELicenseStatus.LicenseAvailable
            Else
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property IsInitialized() As Boolean
        Get
            Return _IsInitialized
        End Get
    End Property

    ''' <summary>
    ''' the filename of global tool preferences to map for this tool from .config subfolder
    ''' </summary>
    ''' <remarks></remarks>
    ''' <returns>file name string</returns>
    Public Function ToolGlobalPrefsFileName() As String
        ' Reads SEToolInfo, so it depends on a successfully loaded tool, as do the other members
        ' that go through SEToolInfo.
        Return GetGlobalPrefsFileName()
    End Function

    ''' <summary>
    ''' the full file path of global tool preferences to map for this tool from .config subfolder 
    ''' </summary>
    ''' <param name="PrefsPath">the path, where preferences are saved</param>
    ''' <value>empty string if not existing, full path of global preferences file</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ToolGlobalPrefsFile(ByVal PrefsPath As String) As String
        ' Returns the full path only when the file exists, otherwise "". Example: PrefsPath "cfg"
        ' and ToolShortName "ABC" check for "cfg\ABC.xml".
        Return GetGlobalPrefFilePath(PrefsPath)
    End Function

    Public ReadOnly Property CommandCount() As Integer
        Get
            Return _CommandCount
        End Get
    End Property

    ''' <summary>
    ''' Groups, Commands, ToolTipTexts, StatusBarTexts, Icons, CommandStyles and HelpContexts are
    ''' parallel lists: index c in each describes command c as filled in by DoInitialize.
    ''' </summary>
    Public Property Groups() As List(Of String)
        Get
            Return _Groups
        End Get
        Set(ByVal value As List(Of String))
            _Groups = value
        End Set
    End Property

    Public Property Commands() As List(Of String)
        Get
            Return _Commands
        End Get
        Set(ByVal value As List(Of String))
            _Commands = value
        End Set
    End Property

    Public Property ToolTipTexts() As List(Of String)
        Get
            Return _ToolTipTexts
        End Get
        Set(ByVal value As List(Of String))
            _ToolTipTexts = value
        End Set
    End Property

    Public Property StatusBarTexts() As List(Of String)
        Get
            Return _StatusBarTexts
        End Get
        Set(ByVal value As List(Of String))
            _StatusBarTexts = value
        End Set
    End Property

    Public Property Icons() As List(Of String)
        Get
            Return _Icons
        End Get
        Set(ByVal value As List(Of String))
            _Icons = value
        End Set
    End Property

    Public Property CommandStyles() As List(Of Integer)
        Get
            Return _CommandStyles
        End Get
        Set(ByVal value As List(Of Integer))
            _CommandStyles = value
        End Set
    End Property

    Public Property HelpContexts() As List(Of Integer)
        Get
            Return _HelpContexts
        End Get
        Set(ByVal value As List(Of Integer))
            _HelpContexts = value
        End Set
    End Property

    Public ReadOnly Property Tool() As Object
        Get
            Return _Tool
        End Get
    End Property

    ''' <summary>
    ''' These lists stay Nothing until GetToolObject finds a tool-info type, so ToolHasGlobalPrefs
    ''' can be used only after a successful load.
    ''' </summary>
    Public ReadOnly Property ToolGlobalPrefTypes() As List(Of Type)
        Get
            Return _ToolGlobalPrefTypes
        End Get
    End Property

    ''' <summary>
    ''' Same order as ToolGlobalPrefTypes: entry i is the display name of type i.
    ''' </summary>
    Public ReadOnly Property ToolGlobalPrefNames() As List(Of String)
        Get
            Return _ToolGlobalPrefNames
        End Get
    End Property

    Public ReadOnly Property ToolHasGlobalPrefs() As Boolean
        Get
            Return ToolGlobalPrefTypes.Count > 0
        End Get
    End Property

    Public ReadOnly Property ToolGlobalHiddenPrefTypes() As List(Of Type)
        Get
            Return _ToolGlobalHiddenPrefTypes
        End Get
    End Property

#End Region 'Tool Info

#Region "Tool Content"

    Private _IsAddinTool As Boolean
    Private _SEToolInfo As SEToolProperties
    Private _AsmName As String
    Private _AsmVersion As String
    Private _FileVersion As String

    Private _ToolHelpFile As String     'file for F1 help of this tool
    ''' <summary>
    ''' Starts True. SetLicenseStatus can clear it, and GetEnabled and SetEnabled overwrite it from
    ''' the registry or the caller.
    ''' </summary>
    Private _Enabled As Boolean = True
    Private _LicenseStatus As ILicenseProvider.ELicenseStatus
    Private _IsInitialized As Boolean
    Private _CommandCount As Integer

    ''' <summary>
    ''' Created empty by the field initializers, which the private constructor runs through the
    ''' Me.New() call, and only appended to afterwards.
    ''' </summary>
    Private _Groups As List(Of String) = New List(Of String)
    Private _Commands As List(Of String) = New List(Of String)
    Private _ToolTipTexts As List(Of String) = New List(Of String)
    Private _StatusBarTexts As List(Of String) = New List(Of String)

    Private _Icons As List(Of String) = New List(Of String)
    Private _CommandStyles As List(Of Integer) = New List(Of Integer)
    Private _HelpContexts As List(Of Integer) = New List(Of Integer)

    ''' <summary>
    ''' Holds the tool cast to its interface version, or Nothing. DoInitialize calls GetCommandCount
    ''' on it late-bound, whichever interface it implements.
    ''' </summary>
    Private _Tool As Object
    Private _ToolGlobalPrefTypes As List(Of Type)
    Private _ToolGlobalPrefNames As List(Of String)

    Private _ToolGlobalHiddenPrefTypes As List(Of Type)

#End Region 'Tool Content

#Region "Construction and Destruction"

    'make ctor not externally accesible
    Private Sub New()
    End Sub

    ''' <summary>
    ''' create an AddinToolinfo for a existing dll file
    ''' </summary>
    ''' <param name="ToolFileName">dll to load</param>
    ''' <param name="Culture">the culture to be provided by addin manager FromId</param>
    ''' <param name="testMode"></param>
    ''' <remarks>
    ''' public ctor <
    ''' </remarks>
    Public Sub New(ByVal ToolFileName As String, ByVal Culture As String, ByVal testMode As Boolean)
        ' Chaining to the private constructor runs the field initializers, so the lists exist
        ' before GetToolObject writes to them.
        Me.New()
        Dim toolInfoObject As Object = Nothing
        Dim toolObject As Object = Nothing
        ' When no tool-info type is found, or only one of the two classes is created, nothing
        ' below runs and both SEToolInfo and Tool stay Nothing.
        If GetToolObject(ToolFileName, toolInfoObject, toolObject, testMode) Then
            _SEToolInfo = New SEToolProperties(toolInfoObject, CurrentSEVersion, Culture, UseExactType)
            ' CType fails with an exception if the created tool does not implement the interface
            ' that matches its declared version. An interface version other than 0, 1 or 2 leaves
            ' Tool as Nothing.
            If SEToolInfo.ToolInterfaceVersion = 2 Then
                _Tool = CType(toolObject, VALRETIAToolInterfaces2.IPBUTool)
            Else
                If SEToolInfo.ToolInterfaceVersion = 1 Then
                    _Tool = CType(toolObject, VALRETIAToolInterfaces1.IPBUTool)
                Else
                    If SEToolInfo.ToolInterfaceVersion = 0 Then
                        _Tool = CType(toolObject, VALRETIAToolInterfaces.IPBUTool)
                    End If
                End If
            End If

        End If ' Get Tool Object
    End Sub 'New


#End Region 'Construction and Destruction


#Region "Private Members"


    ''' <summary>
    ''' check if the provided dll is has a VALRETIATool.ToolInfo and PBUtool Class
    ''' </summary>
    ''' <param name="thisFile">the dll file</param>
    ''' <param name="toolInfoObject">the Tool Information</param>
    ''' <param name="toolObject">a tool instance</param>
    ''' <returns>true if dll is a tool, toolInfo and toolObject are returned</returns>
    ''' <remarks></remarks>
    Private Function GetToolObject(ByVal thisFile As String, _
                                   ByRef toolInfoObject As Object, _
                                   ByRef toolObject As Object, ByVal testMode As Boolean) _
                                   As Boolean

        ' Reset first, so every early Return below reports False.
        _IsAddinTool = False

        'define a interface key

        Dim tName As String

        Dim thisAsm As Assembly
        Dim theseTypes() As Type
        Dim thisType As Type
        Dim isHidden As Boolean

        Dim tTypes As List(Of Type) = New List(Of Type)
        Dim hiddenTypes As List(Of Type) = New List(Of Type)
        Dim tNames As List(Of String) = New List(Of String)

        If testMode Then logger.Info(System.Reflection.MethodBase.GetCurrentMethod.Name & " of " & IO.Path.GetFileName(thisFile))


        Try
            ' A failure to load or read version info shows a message box and ends the search, so a
            ' bad file produces a dialog rather than an exception for the caller.
            thisAsm = Assembly.LoadFrom(thisFile)

            Dim myVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(thisFile)
            _FileVersion = myVersionInfo.FileVersion
        Catch ex As Exception
            logger.Fatal("Can not load managed assembly: " & ex.Message)
            MsgBox(ex.Message)
            Return IsAddinTool
        End Try

        Try
            theseTypes = thisAsm.GetExportedTypes
        Catch ex As Exception
            logger.Fatal(ex.Message)
            MsgBox("Error loading DLL:" & vbCrLf & thisFile & vbCrLf & ex.Message)
            Return IsAddinTool
        End Try
        'ok we suceeded in loading the dll, lets enumerate all exported types
        For i As Integer = 0 To theseTypes.Length - 1
            thisType = thisAsm.GetType(theseTypes(i).FullName)
            tName = theseTypes(i).Name
            Select Case tName
                Case VALRETIA_TOOL_INFO_INTERFACE_NAME
                    Try
                        ' Assembly name and full name are recorded only when the tool-info class
                        ' is created successfully. If its constructor throws, the error is shown
                        ' and the loop continues.
                        toolInfoObject = Activator.CreateInstance(thisType)
                        _AsmName = thisAsm.ManifestModule.Name
                        _AsmVersion = thisAsm.FullName 'Version="1.0.6105.3291"
                    Catch ex As Exception
                        logger.Error("Error loading toolInfo:" & vbCrLf & thisFile & vbCrLf & ex.Message)
                        MsgBox("Error loading toolInfo:" & vbCrLf & thisFile & vbCrLf & ex.Message)
                    End Try

                Case VALRETIA_TOOL_INTERFACE_NAME
                    Try
                        toolObject = Activator.CreateInstance(thisType)
                    Catch ex As Exception
                        logger.Error("Error loading Tool:" & vbCrLf & thisFile & vbCrLf & ex.Message)
                        MsgBox("Error loading Tool:" & vbCrLf & thisFile & vbCrLf & ex.Message)
                    End Try
                Case Else
                    ' Every other exported type is tested as a preferences class. Visible ones add
                    ' both the type and its display name, which keeps the two lists the same
                    ' length and in the same order.
                    If IsToolGlobalOptClass(theseTypes(i), isHidden) Then
                        If isHidden Then
                            hiddenTypes.Add(theseTypes(i))
                        Else
                            tTypes.Add(theseTypes(i))
                            tNames.Add(GetDisplayName(theseTypes(i)))
                        End If
                    End If
            End Select
        Next i

        ' Without a tool-info object the file is not a tool, so any tool object already created is
        ' dropped and the preference lists are not stored.
        If toolInfoObject Is Nothing Then
            If testMode Then logger.Info(System.Reflection.MethodBase.GetCurrentMethod.Name & " Library [" & FileVersion & "]:" & theseTypes.Length & " types in " & thisAsm.FullName)
            toolObject = Nothing
            theseTypes = Nothing
            thisAsm = Nothing
        Else
            ' A tool needs both classes. A tool-info type without a tool class still stores the
            ' preference lists, but the method returns False.
            _IsAddinTool = (Not IsNothing(toolInfoObject)) And (Not IsNothing(toolObject))
            If testMode Then logger.Info(System.Reflection.MethodBase.GetCurrentMethod.Name & IIf(Me.IsAddinTool, " VALRETIATool", " No Tool Interface found") & " [" & FileVersion & "]:" & theseTypes.Length & " types in " & thisAsm.FullName)

            _ToolGlobalPrefTypes = tTypes
            _ToolGlobalPrefNames = tNames

            _ToolGlobalHiddenPrefTypes = hiddenTypes

        End If

        Return IsAddinTool
    End Function

    ''' <summary>
    ''' get the full expected File path for global preference file
    ''' </summary>
    ''' <param name="GlobalPath"></param>
    ''' <returns>path\file if exists else empty string</returns>
    Private Function GetGlobalPrefFilePath(ByVal GlobalPath As String) As String
        Dim GlobPrefFile As String
        GlobPrefFile = IO.Path.Combine(GlobalPath, GetGlobalPrefsFileName)

        If IO.File.Exists(GlobPrefFile) Then
            Return GlobPrefFile
        End If
        Return ""
    End Function

    ''' <summary>
    ''' the expected file name of the global preference file
    ''' </summary>
    ''' <returns>tool short name with .xml extension</returns>
    Private Function GetGlobalPrefsFileName() As String
        Return SEToolInfo.ToolShortName & ".xml"
    End Function

#End Region 'Private Members

    Public Overrides Function ToString() As String
        Return SEToolInfo.ToolShortName & "(" & SEToolInfo.ToolName & "), V" & CStr(SEToolInfo.ToolSEVersion)
    End Function

    Public Function Report() As String
        Return "Tool (" & SEToolInfo.ToolIndex.ToString & ") " & SEToolInfo.ToolName + vbTab + "Key: " + ToolKeyIndex.ToString + vbTab + "Enabled: " + Enabled.ToString + vbTab + "AssemblyName: " + AsmName +
            vbTab + "Version:" + AsmVersion +
             vbTab + "GUID:" + SEToolInfo.ToolGUID +
             vbTab + "License: " + LicenseStatus.ToString +
            vbTab + "initialized: " + IsInitialized.ToString
    End Function


#Region "Public Methods"
    ''' <summary>
    ''' set the license status 
    ''' if status is trial then set enabled to false
    ''' </summary>
    ''' <param name="licenseStatus"></param>
    ''' <remarks></remarks>
    Friend Sub SetLicenseStatus(ByVal licenseStatus As ILicenseProvider.ELicenseStatus)
        ' The status passed in is always stored. Only statuses other than LicenseAvailable and
        ' LicenseNotNeeded also clear _Enabled, and nothing here sets it back to True.
        _LicenseStatus = Licensing.ILicenseProvider.ELicenseStatus.Unknown
        If licenseStatus = Licensing.ILicenseProvider.ELicenseStatus.LicenseAvailable _
           Or licenseStatus = Licensing.ILicenseProvider.ELicenseStatus.LicenseNotNeeded Then
            _LicenseStatus = licenseStatus
        Else
            _LicenseStatus = licenseStatus
            _Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' initialize and get help infos and groups for this tool
    ''' </summary>
    ''' <param name="SEAppl">SE Application</param>
    ''' <param name="globPath">config Path (SE .config path)</param>
    ''' <param name="helpPath">location to search help files</param>
    ''' <remarks>
    ''' </remarks>
    Friend Sub DoInitialize(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal SEAddin As SolidEdgeFramework_VALRETIA.ISEAddInEx, ByVal GlobPath As String, ByVal HelpPath As String)

        ' Tool initialization runs at most once. If the tool is already initialized, or there is
        ' no tool, execution skips straight to reading the command count.
        If Not IsInitialized AndAlso Not Tool Is Nothing Then
            'tool present
            _CommandCount = 0
            Try
                If SEToolInfo.ToolInterfaceVersion = 0 Then
                    ' Version 0 receives the application object. Version 1 also receives the
                    ' config path, and version 2 receives the add-in object instead of the
                    ' application. Any version other than 0 or 1 takes the version 2 path.
                    _IsInitialized = CType(_Tool, VALRETIAToolInterfaces.IPBUTool).InitializeTool(CStr(SEToolInfo.CurrentLanguage), SEAppl)
                Else
                    If SEToolInfo.ToolInterfaceVersion = 1 Then
                        Dim v1Tool As VALRETIAToolInterfaces1.IPBUTool
                        v1Tool = CType(_Tool, VALRETIAToolInterfaces1.IPBUTool)

                        _IsInitialized = v1Tool.InitializeToolEx(CStr(SEToolInfo.CurrentLanguage), SEAppl, GlobPath)
                        ' The help file is read only when initialization reports success. A False
                        ' result without an exception still lets the command reading below run.
                        If IsInitialized Then _ToolHelpFile = v1Tool.GetHelpFile(0)

                    Else 'v2
                        Dim V2Tool As VALRETIAToolInterfaces2.IPBUTool = CType(Tool, VALRETIAToolInterfaces2.IPBUTool)
                        _IsInitialized = V2Tool.InitializeToolEx2(CStr(SEToolInfo.CurrentLanguage), SEAddin, GlobPath)
                        If IsInitialized Then _ToolHelpFile = V2Tool.GetHelpFile(0)
                    End If
                End If
            Catch ex As Exception
                'halt on error, log
                logger.ErrorFormat("Init failed for {0}:{1}", SEToolInfo.ToolShortName, ex.Message)
                ' After an initialization exception the method ends with _IsInitialized False and
                ' _CommandCount 0, so no commands are added.
                Return
            End Try  'in error

        End If ' not isInitialized & Tool available


        ' ---------------------------- read command count
        Try
            ' A late-bound call on the object. When _Tool is Nothing or the call fails, the
            ' exception is swallowed and the method ends without commands.
            _CommandCount = CInt(_Tool.GetCommandCount())
        Catch ex As Exception
            'halt on error
            Return
        End Try

        ' ---------------------------- read command entries
        If _CommandCount > 0 Then
            ' The loop index is a Short, so a command count above 32768 raises an
            ' OverflowException from CShort. The lists are not cleared here, so each call that
            ' reaches this loop appends another set of entries.
            For c As Short = 0 To CShort(_CommandCount - 1)
                ' Version 2 uses the V12 reader and version 1 uses the V11 reader. Every other
                ' value, including those above 2, uses the V10 reader.
                If SEToolInfo.ToolInterfaceVersion = 2 Then
                    GetToolCommandsV12(_Tool, c)
                Else
                    If SEToolInfo.ToolInterfaceVersion = 1 Then
                        GetToolCommandsV11(_Tool, c)
                    Else
                        GetToolCommandsV10(_Tool, c)
                    End If
                End If

            Next c ' command count
        End If ' there are tools

    End Sub 'DoInitialize


    Public Function GetEnabled() As Boolean
        ' Without a known SE version the tool is reported disabled. Otherwise the registry value
        ' for the current version decides, and the result is also stored in _Enabled.
        If CurrentSEVersion > 0 Then
            _Enabled = GetToolEnabled(CurrentSEVersion)
        Else
            _Enabled = False
        End If
        Return _Enabled
    End Function 'GetEnabled


    Friend Function SetEnabled(ByVal Enabled As Boolean) As Boolean
        Dim result As Boolean
        If CurrentSEVersion > 0 Then
            ' SetToolEnabled returns Object, so CBool converts it. The in-memory flag changes only
            ' when the registry write succeeds.
            result = CBool(SetToolEnabled(Enabled, CurrentSEVersion))
            If result Then _Enabled = Enabled
        Else
            ' With no SE version set, only memory changes and the function returns False, because
            ' result keeps its default.
            _Enabled = Enabled
        End If
        Return result
    End Function 'SetEnabled

    ''' <summary>
    ''' Reads the command's texts live from the tool instead of from the lists filled by
    ''' DoInitialize. The text outputs are reset to "" first, but ImageFile keeps the caller's value
    ''' when the method returns False.
    ''' </summary>
    Friend Function GetCurrentToolTexts(ByVal c As Short,
                                   ByRef Caption As String,
                                   ByRef ToolTip As String,
                                   ByRef Description As String, ByRef ImageFile As String) As Boolean
        Caption = ""
        ToolTip = ""
        Description = ""
        If SEToolInfo.ToolInterfaceVersion = 0 Then
            Dim v0Tool As VALRETIAToolInterfaces.IPBUTool
            v0Tool = TryCast(_Tool, VALRETIAToolInterfaces.IPBUTool)
            If Not v0Tool Is Nothing Then
                Caption = v0Tool.GetCommandText(c)
                ' Version 0 tools have no separate tooltip or status bar text, so the caption
                ' serves as tooltip and the description fills the Description output.
                ToolTip = Caption
                Description = v0Tool.GetCommandDescription(c)
                ImageFile = v0Tool.GetCommandIconFile(c)

                Return True
            Else
                Return False
            End If

        Else
            If SEToolInfo.ToolInterfaceVersion = 1 Then
                Dim v1Tool As VALRETIAToolInterfaces1.IPBUTool
                v1Tool = TryCast(_Tool, VALRETIAToolInterfaces1.IPBUTool)
                If Not v1Tool Is Nothing Then
                    Caption = v1Tool.GetCommandText(c)
                    ToolTip = v1Tool.GetCommandDescription(c)
                    Description = v1Tool.GetCommandStatusBar(c)
                    ImageFile = v1Tool.GetCommandIconFile(c)

                    Return True
                Else
                    Return False
                End If
            Else
                ' Version 2 and any higher version read through the version 2 interface. A
                ' negative version returns False.
                If SEToolInfo.ToolInterfaceVersion >= 2 Then
                    Dim v2Tool As VALRETIAToolInterfaces2.IPBUTool
                    v2Tool = TryCast(_Tool, VALRETIAToolInterfaces2.IPBUTool)
                    If Not v2Tool Is Nothing Then
                        Caption = v2Tool.GetCommandText(c)
                        ToolTip = v2Tool.GetCommandDescription(c)
                        Description = v2Tool.GetCommandStatusBar(c)
                        ImageFile = v2Tool.GetCommandIconFile(c)

                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If

            End If
        End If
    End Function

    ''' <summary>
    ''' Get the command information (icons , command texts) from tool
    ''' </summary>
    ''' <param name="Tool"></param>
    ''' <param name="c"></param>
    ''' <remarks></remarks>
    Private Sub GetToolCommandsV10(ByVal Tool As Object, ByVal c As Short)
        ' Version 0 tools give no help context, so each command gets DEFAULT_HELP_CONTEXT, and the
        ' command text serves as the tooltip. If the cast fails, nothing is added for this
        ' command.
        Dim v0Tool As IPBUTool = TryCast(Tool, IPBUTool)
        If Not v0Tool Is Nothing Then
            ' The seven Add calls run in order. An exception part-way through leaves some lists
            ' one entry longer than others, and AddToolDefaultOnError then pads only the shorter
            ' ones.
            Try
                _Groups.Add(v0Tool.GetCommandGroup(c))
                _Commands.Add(v0Tool.GetCommandText(c))

                _Icons.Add(v0Tool.GetCommandIconFile(c))

                _CommandStyles.Add(v0Tool.GetCommandStyle(c))
                _StatusBarTexts.Add(v0Tool.GetCommandDescription(c))
                _ToolTipTexts.Add(v0Tool.GetCommandText(c))
                _HelpContexts.Add(DEFAULT_HELP_CONTEXT)

            Catch ex As Exception
                'error in read command info
                'default to single boring command
                AddToolDefaultOnError(c)
            End Try 'error reading command info

        End If
    End Sub 'get tool command info

    Private Sub GetToolCommandsV11(ByVal Tool As Object, ByVal c As Short)
        Dim v1Tool As VALRETIAToolInterfaces1.IPBUTool = TryCast(Tool, VALRETIAToolInterfaces1.IPBUTool)

        If Not v1Tool Is Nothing Then
            Try
                _Groups.Add(v1Tool.GetCommandGroup(c))
                _Commands.Add(v1Tool.GetCommandText(c))
                _Icons.Add(v1Tool.GetCommandIconFile(c))
                _CommandStyles.Add(v1Tool.GetCommandStyle(c))
                ' From version 1 on, the tooltip comes from the command description and the status
                ' bar from its own text, and help contexts come from the tool.
                _ToolTipTexts.Add(v1Tool.GetCommandDescription(c))
                _StatusBarTexts.Add(v1Tool.GetCommandStatusBar(c))
                _HelpContexts.Add(v1Tool.GetHelpContext(c))
            Catch ex As Exception
                'error in read command info
                'default to single boring command
                AddToolDefaultOnError(c)
            End Try 'errorreading command info

        End If
    End Sub

    Private Sub GetToolCommandsV12(ByVal Tool As Object, ByVal c As Short)
        Dim v2Tool As VALRETIAToolInterfaces2.IPBUTool = TryCast(Tool, VALRETIAToolInterfaces2.IPBUTool)

        If Not v2Tool Is Nothing Then
            Try
                _Groups.Add(v2Tool.GetCommandGroup(c))
                _Commands.Add(v2Tool.GetCommandText(c))
                _Icons.Add(v2Tool.GetCommandIconFile(c))
                _CommandStyles.Add(v2Tool.GetCommandStyle(c))
                _ToolTipTexts.Add(v2Tool.GetCommandDescription(c))
                _StatusBarTexts.Add(v2Tool.GetCommandStatusBar(c))
                _HelpContexts.Add(v2Tool.GetHelpContext(c))
            Catch ex As Exception
                'error in read command info
                'default to single boring command
                AddToolDefaultOnError(c)
            End Try 'errorreading command info

        End If
    End Sub

    ''' <summary>
    ''' Adds a default only to lists holding fewer than cmdId + 1 entries, so all seven lists end at
    ''' the same length. Example: GetCommandStyle throws for command 3 after Groups, Commands and
    ''' Icons reached 4 entries; only CommandStyles, ToolTipTexts, StatusBarTexts and HelpContexts,
    ''' still at 3, get defaults. This relies on entries 0 to cmdId - 1 already being present.
    ''' </summary>
    Private Sub AddToolDefaultOnError(ByVal cmdId As Short)
        If _Groups.Count < cmdId + 1 Then _Groups.Add(DEFAULT_TEXT)
        If _Commands.Count < cmdId + 1 Then _Commands.Add(DEFAULT_TEXT)
        If _Icons.Count < cmdId + 1 Then _Icons.Add(DEFAULT_ICON)
        If _CommandStyles.Count < cmdId + 1 Then _CommandStyles.Add(DEFAULT_STYLE)
        If _ToolTipTexts.Count < cmdId + 1 Then _ToolTipTexts.Add("Error cannot read Command " & cmdId.ToString)
        If _StatusBarTexts.Count < cmdId + 1 Then _StatusBarTexts.Add(DEFAULT_TEXT)
        If _HelpContexts.Count < cmdId + 1 Then _HelpContexts.Add(DEFAULT_HELP_CONTEXT)

    End Sub

    ''' <summary>
    ''' When the class has no CategoryAttribute, the collection's indexer returns that attribute
    ''' type's default instance, whose category matches neither constant, so the result is False.
    ''' Only classes can qualify.
    ''' </summary>
    Private Function IsToolGlobalOptClass(ByVal t As Type, ByRef isHidden As Boolean) As Boolean
        isHidden = False
        Dim isPref As Boolean = False
        If t.IsClass Then
            Dim aCol As AttributeCollection =
                TypeDescriptor.GetAttributes(t)
            If aCol.Count > 0 Then
                Dim primaryCategory As CategoryAttribute = CType(aCol.Item(GetType(CategoryAttribute)), CategoryAttribute)
                If primaryCategory.Category = GLOBAL_PREF_CLASS_CAT Then
                    isPref = True
                End If

                If primaryCategory.Category = GLOBAL_PREF_CLASS_HIDDEN_CAT Then
                    isPref = True
                    isHidden = True
                End If
                Return isPref
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' return the DisplayName Attribute
    ''' if DisplayName is empty return type name
    ''' </summary>
    ''' <param name="t"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetDisplayName(ByVal t As Type) As String
        ' Starts from the type name and replaces it only with a non-empty DisplayName attribute.
        ' Any error while reading the attribute is ignored and the type name is kept.
        Dim displayName As String = ""
        If t.IsClass Then
            Dim aCol As AttributeCollection =
                TypeDescriptor.GetAttributes(t)
            displayName = t.Name
            If aCol.Count > 0 Then
                Try
                    Dim primaryDisplay As DisplayNameAttribute = CType(aCol.Item(GetType(DisplayNameAttribute)), DisplayNameAttribute)
                    If primaryDisplay.DisplayName <> "" Then Return primaryDisplay.DisplayName
                Catch ex As Exception
                    'do nothing
                End Try
            End If
        End If
        Return displayName
    End Function

    Private Function GetToolEnabled(ByVal currentSEVersion As Integer) As Boolean
        Dim seVers As Integer

        ' A ToolSEVersion of 0 or below means any version: seVers takes the current version, so
        ' the comparison below always passes. A positive ToolSEVersion must equal
        ' currentSEVersion, or the result is False without reading the registry.
        If SEToolInfo.ToolSEVersion <= 0 Then
            seVers = currentSEVersion 'Available in all sev
        Else
            seVers = SEToolInfo.ToolSEVersion 'Available in one sev
        End If

        If seVers = currentSEVersion Then
            Dim baseKey As String = ToolRegistryHelper.GetBaseKey(False, String.Format("Version {0}\{1}\{2}", currentSEVersion, REG_KEY_TOOLS, SEToolInfo.ToolShortName), currentSEVersion)
            Dim enabled As String
            Try
                ' Registry.GetValue returns Nothing when the key is missing and the "true" default
                ' when only the value is missing, so both cases count as enabled. A stored string
                ' that CBool cannot convert raises an exception, which this method does not catch.
                enabled = CType(Registry.GetValue(baseKey, REG_VAL_TOOL_ENABLED, "true"), String)

                If enabled Is Nothing Then
                    Return True
                Else
                    Return CBool(enabled)
                End If
            Catch ex As System.NullReferenceException
                Return True
            End Try
        Else
            Return False
        End If
    End Function

    Private Function SetToolEnabled(ByVal enable As Boolean, ByVal currentSEVersion As Integer)
        Dim seVers As Integer

        If SEToolInfo.ToolSEVersion <= 0 Then
            seVers = currentSEVersion 'Available in all sev
        Else
            seVers = SEToolInfo.ToolSEVersion 'Available in one sev
        End If

        If seVers = currentSEVersion Then
            Dim baseKey As String = ToolRegistryHelper.GetBaseKey(False, String.Format("Version {0}\{1}\{2}", currentSEVersion, REG_KEY_TOOLS, SEToolInfo.ToolShortName), currentSEVersion)

            Try
                ' Registry.SetValue creates the key when it is missing. The value is written as
                ' "True" or "False", the form that GetToolEnabled converts back with CBool. Any
                ' failure returns False.
                Registry.SetValue(baseKey, REG_VAL_TOOL_ENABLED, enable.ToString)
                Return True
            Catch
                Return False
            End Try
        Else
            Return False
        End If

    End Function

#End Region 'Public Methods

End Class 'Tool Info

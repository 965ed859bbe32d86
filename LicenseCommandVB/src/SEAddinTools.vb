' Finds the add-in tool assemblies for the running Solid Edge installation, keeps them in a
' key-sorted list plus a by-name lookup, applies licenses and initialises them, and works out the
' culture, help URLs and global preferences folder they share. Construction reads the Solid Edge
' and setup versions and the culture. SetToolsPath must then fix the tools folder and help URLs
' before LoadPBUSETools, which returns at once while the tools folder is empty.
' CalculateGlobalPathInfo resolves the preferences folder that LoadPBUSETools hands to each tool,
' and copies a network folder into a local offline copy. Most settings live in the Windows
' registry, and registry failures are swallowed so that defaults apply.
Imports log4net
Imports VALRETIA

Imports System.IO
Imports VALRETIA.Framework
Imports VALRETIA.Framework.Text
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeInstallData_VALRETIA

''' <summary>
''' Sammlung der erkannten und ggf. geladenen Sub-Add-Ins
''' </summary>
Friend Class SEAddinTools
	''' <summary>
	''' Tools keyed by slot. The key is either a fixed index 1 to 99 declared by the tool, or 100 to
	''' 199 handed out in file order to tools that declare 0. Because the list is sorted, its Values
	''' list fixed-index tools first.
	''' </summary>
	Private _SEAddinTools As New SortedList(Of Integer, SEAddinToolInfo)
	''' <summary>
	''' Holds the same tool objects keyed by short name, using the default case-sensitive comparer;
	''' ReadTools uses it to reject two files that carry one name.
	''' </summary>
	Private _SEAddinToolNames As New Dictionary(Of String, SEAddinToolInfo)
	''' <summary>
	''' Set by the constructor and by LoadPBUSETools when an add-in object is passed; it decides
	''' which version-message value HideNewVersionMessage reads and writes.
	''' </summary>
	Private _AddinActive As Boolean = False
	Private _SEMainVersion As Integer
	Private _SEVersion As System.Version
	Private _SetupVersion As System.Version
	Private _Culture As String
	Private _CultureSE As String
	Private _CultureSource As String
	''' <summary>
	''' Fallback culture for help folders when the chosen culture has none.
	''' </summary>
	Private ReadOnly _DefaultCulture As String = "de-DE"
	''' <summary>
	''' Holds either the missing start folder from SetToolsPath or the CR/LF-joined load messages
	''' from ReadTools.
	''' </summary>
	Private _ToolErrors As String = ""
	Private _RibbonTabName As String = MENU_NAME
	Private _ToolPath As String
	Private _GlobalPrefsDefaultPath As Object = ""
	Private _GlobalPrefPath As String = ""
	Private _GlobalPrefSavedPath As String = ""
	Private _GlobalPathExists As Boolean
	Private _GlobalPathFallbackToDefault As Boolean
	Private _IsGlobalPathOnNetwork As Boolean
	Private _GlobalOfflinePath As String
	Private _GlobalIsOffline As Boolean
	''' <summary>
	''' Whole hours since the last successful sync of the offline copy. It stays zero unless running
	''' from the offline folder with a readable sync date.
	''' </summary>
	Private _OfflineHours As Integer
	Private _ToolLicenses As VALRETIATools_Licenses

	''' <summary>
	''' log4net logger named after this class; LoadPBUSETools raises its level to Debug in test
	''' mode.
	''' </summary>
	Private ReadOnly _Logger As ILog = LogManager.GetLogger(Reflection.MethodBase.GetCurrentMethod().DeclaringType)

	Private Const MENU_NAME As String = "VALRETIA Tools"
	Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"
	Private Const PRIVATE_CONFIG_OFFLINE_SUB_PATH As String = "Offline"
	Private Const REG_KEY_TOOLS_BASE As String = "Software\VALRETIA\SE Tools"
	Private Const REG_VAL_STD_CULTURE As String = "DefaultCulture"
	Private Const REG_VAL_HELP_URL As String = "HelpURL"
	Private Const REG_VAL_HELP_URL_DEFAULT As String = "https://help.cadtools.example/setools"
	''' <summary>
	''' {0} is the Solid Edge main version, left empty for the version-independent tools tree, and
	''' {1} is the culture name.
	''' </summary>
	Private Const DEFAULT_HELP_URL_SUBDIR_FORMAT As String = "/PBUSETOOLS{0}/{1}"
	''' <summary>
	''' {0} is the minor part of the setup version, or 0 for the fallback release notes.
	''' </summary>
	Private Const RELEASE_FILE_NAME_FORMAT As String = "ReleaseInfo_{0}"
	Private Const REG_VAL_TEST_MODE As String = "AddinTest"
	Private Const REG_VAL_GLOB_PREF_PATH As String = "GlobalPreferencesPath"
	Private Const REG_VAL_GLOB_OFFLINE As String = "GlobalsOffline"
	Private Const REG_VAL_GLOB_SYNC_Date As String = "GlobalsLastSyncDate"
	Private Const REG_VAL_NO_VERS_MESSAGE As String = "HideNewVersionMessage"

	Friend Const REG_VALRETIA_UNINST As String = "HKEY_LOCAL_MACHINE\Software\Microsoft\Windows\CurrentVersion\Uninstall\VALRETIA_SE Tools"
	Friend Const REG_VALRETIA_VERS As String = "DisplayVersion"
	''' <summary>
	''' {0} takes the Solid Edge main version.
	''' </summary>
	Friend Const REG_SE_BASE As String = "HKEY_CURRENT_USER\Software\Siemens\Solid Edge\Version {0}"
	Private Const REG_VAL_GLOB_COPY_PREFS As String = "CopyPrefDuringSEStartup"
	''' <summary>
	''' True when the culture follows Solid Edge rather than a culture stored by the user.
	''' </summary>
	Private _UseSECulture As Boolean

	''' <summary>
	''' License summary filled by LoadPBUSETools. LicenseWarnThreshold is set only for unexpired
	''' licenses: 5 for demo and 14 for subscription.
	''' </summary>
	Friend Property ToolLicenseMode As VALRETIATools_Licenses.ELicenseForm
	Friend Property NeedsAnyLicense As Boolean
	Friend Property AnyToolEnabled As Boolean
	Friend Property LicenseCount As Integer
	Friend Property LicenseDaysLeft As Integer
	Friend Property LicenseWarnThreshold As Integer
	Friend Property LicenseErrorText As String

	Private _HelpPath As String
	Private _HelpURLBase As String
	Private _HelpURLRelease As String
	Private _HelpURLReleaseDefault As String
	Private _HelpURLTools As String
	Private _HelpURLToolsDefault As String
	Private _HelpURLReleaseInfo As String

	''' <summary>
	''' Private, so every instance goes through New(InAddin). If the Solid Edge version cannot be
	''' read, the main version is 0 and the method exits before GetLanguage, leaving the culture
	''' fields unset.
	''' </summary>
	Private Sub New()
		MyBase.New()
		_SEAddinTools = New SortedList(Of Integer, SEAddinToolInfo)
		' Hands SEAddinToolInfo its shared registry base before any ToolsRegistryPath call made
		' below.
		SEAddinToolInfo.ToolsRegistryBase = REG_KEY_TOOLS_BASE
		Try
			_SEVersion = Me.GetCurrentSEVersion
			_SEMainVersion = _SEVersion.Major
			_SetupVersion = GetSetupVersion()
			' With no uninstall entry, version 0.0 is used, which makes the release-notes folder
			' ReleaseInfo_0.
			If _SetupVersion Is Nothing Then _SetupVersion = New Version 'Console-Mode

			If SEMainVersion = 0 Then
				Throw New InvalidProgramException("Solid Edge not found!")
			End If
		Catch ex As Exception
			_SEMainVersion = 0
			Console.WriteLine("Failed to read Solid Edge version.")
			_Logger.Error("Failed to read Solid Edge version.")
			Exit Sub
		End Try
		GetLanguage(_SEMainVersion)
	End Sub

	Public Sub New(InAddin As Boolean)
		MyClass.New()
		_AddinActive = InAddin
	End Sub


	''' <summary>
	''' Returns a new list in key order, so callers can change the list without touching the
	''' collection.
	''' </summary>
	Public ReadOnly Property Tools As List(Of SEAddinToolInfo)
		Get
			Return _SEAddinTools.Values.ToList
		End Get
	End Property

	Public ReadOnly Property Count As Integer
		Get
			Return _SEAddinTools.Count
		End Get
	End Property

	Public ReadOnly Property Culture As String
		Get
			Return _Culture
		End Get
	End Property

	Public ReadOnly Property CultureSE As String
		Get
			Return _CultureSE
		End Get
	End Property

	Public ReadOnly Property UseCultureFromSolidEdge As Boolean
		Get
			Return _UseSECulture
		End Get
	End Property

	''' <summary>
	''' Describes where each culture candidate came from, as built by GetLanguage, for example "OS:
	''' de-DE, SE: en-US".
	''' </summary>
	Public ReadOnly Property CultureResult As String
		Get
			Return _CultureSource
		End Get
	End Property


	''' <summary>
	''' Holds MENU_NAME until LoadPBUSETools replaces it with the localized name.
	''' </summary>
	Public ReadOnly Property RibbonTabName As String
		Get
			Return _RibbonTabName
		End Get
	End Property

	Public ReadOnly Property ToolPath As String
		Get
			Return _ToolPath
		End Get
	End Property

	Public ReadOnly Property GlobalPreferencesPath As String
		Get
			Return _GlobalPrefPath
		End Get
	End Property

	Public ReadOnly Property DefaultGlobalPreferencesPath As String
		Get
			Return _GlobalPrefsDefaultPath
		End Get
	End Property

	Public ReadOnly Property SavedGlobalPreferencesPath As String
		Get
			Return _GlobalPrefSavedPath
		End Get
	End Property


	Public ReadOnly Property GlobalPathExists As Boolean
		Get
			Return _GlobalPathExists
		End Get
	End Property

	Public ReadOnly Property GlobalPathFallbackToDefault As Boolean
		Get
			Return _GlobalPathFallbackToDefault
		End Get
	End Property

	Public ReadOnly Property GlobalPathIsOnNetwork As Boolean
		Get
			Return _IsGlobalPathOnNetwork
		End Get
	End Property

	Public ReadOnly Property GlobalPathOffline As String
		Get
			Return _GlobalOfflinePath
		End Get
	End Property

	Public ReadOnly Property GlobalPathIsOffline As Boolean
		Get
			Return _GlobalIsOffline
		End Get
	End Property


	Public ReadOnly Property OfflineHours As Integer
		Get
			Return _OfflineHours
		End Get
	End Property


	Public ReadOnly Property HelpPath As String
		Get
			Return _HelpPath
		End Get
	End Property
	Public ReadOnly Property HelpURLBase As String
		Get
			Return _HelpURLBase
		End Get
	End Property

	Public ReadOnly Property HelpURLRelease As String
		Get
			Return _HelpURLRelease
		End Get
	End Property

	Public ReadOnly Property HelpURLTools As String
		Get
			Return _HelpURLTools
		End Get
	End Property

	Public ReadOnly Property HelpURLToolsDefault As String
		Get
			Return _HelpURLToolsDefault
		End Get
	End Property

	Public ReadOnly Property HelpURLReleaseInfo As String
		Get
			Return _HelpURLReleaseInfo
		End Get
	End Property



    Public ReadOnly Property SEMainVersion As Integer
        Get
            Return _SEMainVersion
        End Get
    End Property

    Public ReadOnly Property SEVersion As System.Version
        Get
            Return _SEVersion
        End Get
    End Property

    Public ReadOnly Property SetupVersion As System.Version
        Get
            Return _SetupVersion
        End Get
    End Property

	''' <summary>
	''' Outside the add-in only the all-users flag counts. Inside it, the message is hidden if the
	''' all-users flag is "1" or if the user hid it for exactly the current setup version. The
	''' setter writes the per-user value inside the add-in and the all-users value otherwise.
	''' </summary>
	Public Property HideNewVersionMessage() As Boolean
		Get
			Dim aValue As Boolean = False
			aValue = Me.IsAllUsersVersionMessageHidden()
			If Not _AddinActive Then
				Return aValue
			End If
			If aValue = False Then
				aValue = Me.IsMyVersionMessageHidden()
			End If
			Return aValue
		End Get
		Set(value As Boolean)
			Try
				If _AddinActive Then
					Me.SetShowMyVersionMessage(Not value)
				Else
					Me.SetShowAllUsersVersionMessage(Not value)
				End If
			Catch ex As Exception
				'ignore: just don't change it
			End Try
		End Set
	End Property

	Public ReadOnly Property ToolErrors As String
		Get
			Return _ToolErrors
		End Get
	End Property

	''' <summary>
	''' Read from the registry on every access. A missing key makes GetValue return Nothing, whose
	''' ToString throws, so test mode is off unless the value is exactly "1".
	''' </summary>
	Public ReadOnly Property TestMode As Boolean
		Get
			Dim aValue As String = "0"
			Dim aPath As String = SEAddinToolInfo.ToolsRegistryPath(True)
			Try
				aValue = Microsoft.Win32.Registry.GetValue(aPath, REG_VAL_TEST_MODE, "0").ToString
			Catch ex As Exception
				Return False
			End Try
			Return (aValue = "1")
		End Get
	End Property

	''' <summary>
	''' Looks in the Solid Edge user key for the current main version, which GetSERegBase queries
	''' afresh. A missing value converts to 0 and gives False.
	''' </summary>
	Public ReadOnly Property AutoUpdatePrefs As Boolean
		Get
			Dim aValue As Integer = 0
			Dim aPath As String = GetSERegBase() & "\Global"
			Try
				aValue = CType(Microsoft.Win32.Registry.GetValue(aPath, REG_VAL_GLOB_COPY_PREFS, 0), Integer)
			Catch ex As Exception
				Return False
			End Try
			Return (aValue = 1)
		End Get
	End Property


	''' <summary>
	''' Resets the tools, names, errors, licenses and help path first, so a failed call leaves an
	''' empty set. For an existing folder, it splits the path into a base and a tools folder, puts
	''' the local docs under base\Docs and rebuilds the help URLs for the current culture. It
	''' returns the base folder. When the folder is missing it returns "" and stores the folder name
	''' in ToolErrors.
	''' </summary>
	Friend Function SetToolsPath(startPath As String) As String
		Dim aPath As String = ""
		_SEAddinTools.Clear()
		_SEAddinToolNames.Clear()
		_ToolErrors = ""
		_ToolLicenses = Nothing
		_HelpPath = ""

		If My.Computer.FileSystem.DirectoryExists(startPath) Then
			' _ToolPath is filled through the ByRef argument.
			aPath = GetToolBasePath(startPath, _ToolPath)
			_HelpPath = Path.Combine(aPath, "Docs")
			_Logger.Debug("Local Help: " & _HelpPath)

			GetWebHelpURL(_Culture)
			_Logger.Debug("Base Help URL         : " & _HelpURLBase)
			_Logger.Debug("Release Help URL      : " & _HelpURLRelease)
			_Logger.Debug("Release Info          : " & _HelpURLReleaseInfo)
			_Logger.Debug("Tools Help URL        : " & _HelpURLTools)
			_Logger.Debug("Tools Help default URL: " & _HelpURLToolsDefault)

		Else
			_ToolErrors = startPath
			_ToolPath = ""
			_HelpPath = ""
			_GlobalPrefPath = ""
		End If
		Return aPath
	End Function

	''' <summary>
	''' Resolves the global preferences folder in four steps, each feeding the next: default folder,
	''' saved registry value, the choice between them, then offline handling. Example: a saved
	''' network share that is unreachable is kept, and GetFinalGlobalPath then swaps in the local
	''' offline copy if a sync date exists.
	''' </summary>
	Friend Sub CalculateGlobalPathInfo(startPath As String)
		Dim aPath = ""
		Dim tfSEToolBasePath As String = GetToolBasePath(startPath, aPath)
		_GlobalPrefPath = ""
		_GlobalPrefSavedPath = ""
		_GlobalPrefsDefaultPath = ""
		_GlobalPathExists = False
		_GlobalIsOffline = False
		_GlobalOfflinePath = ""

		_GlobalPrefsDefaultPath = Path.Combine(tfSEToolBasePath, "Preferences")

		' Also sets _IsGlobalPathOnNetwork, which the next three calls depend on.
		_GlobalPrefSavedPath = GetSavedGlobalPath(SEMainVersion, _IsGlobalPathOnNetwork)
		_GlobalPrefPath = GetSavedOrDefaultPath(_GlobalPrefSavedPath, _GlobalPrefsDefaultPath, _IsGlobalPathOnNetwork, _GlobalPathExists, _GlobalPathFallbackToDefault)
		_GlobalOfflinePath = GetGlobalOfflinePath(_IsGlobalPathOnNetwork)
		_GlobalPrefPath = GetFinalGlobalPath(_GlobalPrefPath, _IsGlobalPathOnNetwork, _GlobalOfflinePath, _GlobalPathExists, _GlobalIsOffline)
	End Sub

	''' <summary>
	''' An empty path clears the saved value; other paths are stored as UNC paths. The folder info
	''' is then recomputed from ToolPath, whose "Tools" leaf GetToolBasePath maps back to the
	''' install folder. A registry error skips the recomputation.
	''' </summary>
	Friend Sub SaveGlobalPath(NewPath As String)
		Dim aPath As String = SEAddinToolInfo.ToolsRegistryPath(False, SEMainVersion)
		Try
			If NewPath = "" Then
				Microsoft.Win32.Registry.SetValue(aPath, REG_VAL_GLOB_PREF_PATH, NewPath)
			Else
				NewPath = VALRETIANetwork.GetUNCPath(NewPath)
				Microsoft.Win32.Registry.SetValue(aPath, REG_VAL_GLOB_PREF_PATH, NewPath)
			End If
			CalculateGlobalPathInfo(ToolPath)
		Catch ex As Exception
			'ignore: just don't change it
		End Try
	End Sub

	''' <summary>
	''' An empty NewLang means follow the Solid Edge culture. The raw value, possibly empty, is
	''' written back so GetLanguage makes the same choice on the next start. The help URLs are
	''' rebuilt at once for the new culture.
	''' </summary>
	Friend Sub SetLanguagePreference(NewLang As String)
		If NewLang = "" Then
			_Culture = _CultureSE
			_UseSECulture = True
		Else
			_Culture = NewLang
			_UseSECulture = False
		End If
		GetWebHelpURL(_Culture)
		Dim aPath As String = SEAddinToolInfo.ToolsRegistryPath(True)
		Try
			Microsoft.Win32.Registry.SetValue(aPath, REG_VAL_STD_CULTURE, NewLang)
		Catch ex As Exception
			'ignore, just don't set the value
		End Try
	End Sub

	''' <summary>
	''' Returns the first release-notes page that exists among three candidates, in this order: the
	''' chosen culture with the current ReleaseInfo folder, the default culture with it, then the
	''' chosen culture with ReleaseInfo_0. It returns "" if none exists. StartURL always receives
	''' the first candidate. Local roots are checked on disk; other roots are checked through
	''' InternetHelper.URLExists.
	''' </summary>
	Friend Function GetReleaseHelpURL(ByRef StartURL As String) As String
		Dim LocalPrefix As String = "file:"
		Dim PrefixLen As Integer = LocalPrefix.Length
		Dim aReleaseURL As String = ""

		StartURL = ""

		If HelpURLBase.ToLower.StartsWith(LocalPrefix) Then
			If HelpURLBase.ToLower.StartsWith(LocalPrefix & ("///")) Then
				PrefixLen += 3
			End If
			StartURL = HelpURLRelease & "/" & HelpURLReleaseInfo & "/index.html"
			aReleaseURL = StartURL
			If Not File.Exists(aReleaseURL.Substring(PrefixLen)) Then
				aReleaseURL = _HelpURLReleaseDefault & "/" & HelpURLReleaseInfo & "/index.html"
				If Not File.Exists(aReleaseURL.Substring(PrefixLen)) Then
					aReleaseURL = HelpURLRelease & "/" & String.Format(RELEASE_FILE_NAME_FORMAT, 0) & "/index.html"
					If Not File.Exists(aReleaseURL.Substring(PrefixLen)) Then
						aReleaseURL = ""
					End If
				End If
			End If
		Else
			StartURL = HelpURLRelease & "/" & HelpURLReleaseInfo & "/index.html"
			aReleaseURL = StartURL
			If Not InternetHelper.URLExists(aReleaseURL) Then
				aReleaseURL = _HelpURLReleaseDefault & "/" & HelpURLReleaseInfo & "/index.html"
				If Not InternetHelper.URLExists(aReleaseURL) Then
					aReleaseURL = HelpURLRelease & "/" & String.Format(RELEASE_FILE_NAME_FORMAT, 0) & "/index.html"
					If Not InternetHelper.URLExists(aReleaseURL) Then
						aReleaseURL = ""
					End If
				End If
			End If
		End If
		Return aReleaseURL
	End Function


	''' <summary>
	''' Does its work only when ToolHelpFile is empty; otherwise it returns "" and leaves StartURL
	''' alone. Example (local): for tool "Foo", version 2 and command "Bar", the first candidate is
	''' HelpURLTools/Foo_2/index.html. If that exists, the result is HelpURLTools/Foo_2/Bar.html.
	''' </summary>
	Friend Function GetCommandHelpURL(ToolName As String, ToolHelpFile As String, ToolVersion As Integer,
											CommandName As String, ByRef StartURL As String) As String
		Dim LocalPrefix As String = "file:"
		Dim PrefixLen As Integer = LocalPrefix.Length
		Dim aToolURL As String = ""
		Dim aReleaseFile As Boolean = False

		If ToolHelpFile = "" Then
			If HelpURLBase.ToLower.StartsWith(LocalPrefix) Then
				If HelpURLBase.ToLower.StartsWith(LocalPrefix & ("///")) Then
					PrefixLen += 3
				End If
				' Candidates in order: the versioned page in the chosen culture, the versioned
				' page in the default culture, the unversioned page in the default culture, then
				' the tool's page in the release notes.
				StartURL = HelpURLTools & "/" & ToolName & "_" & ToolVersion.ToString & "/index.html"
				aToolURL = StartURL
				If Not File.Exists(aToolURL.Substring(PrefixLen)) Then
					aToolURL = HelpURLToolsDefault & "/" & ToolName & "_" & ToolVersion.ToString & "/index.html"
					If Not File.Exists(aToolURL.Substring(PrefixLen)) Then
						aToolURL = HelpURLToolsDefault & "/" & ToolName & "/index.html"
						If Not File.Exists(aToolURL.Substring(PrefixLen)) Then
							aReleaseFile = True
							aToolURL = HelpURLRelease & "/" & HelpURLReleaseInfo & "/" & ToolName & ".html"
							If Not File.Exists(aToolURL.Substring(PrefixLen)) Then
								aToolURL = ""
							End If
						End If
					End If
				End If

				' For a release-notes page, a separate ToolName+CommandName page is used when it
				' exists, otherwise an anchor on the tool page. Other pages swap index.html for
				' the command page.
				If CommandName = "" Or aToolURL = "" Then
					Return aToolURL
				Else
					If aReleaseFile Then
						Dim aReleaseURLCheck As String = HelpURLRelease & "/" & HelpURLReleaseInfo & "/" & ToolName & CommandName & ".html"
						If Not File.Exists(aReleaseURLCheck.Substring(PrefixLen)) Then
							Return aToolURL & "#" & CommandName
						Else
							Return aReleaseURLCheck
						End If
					Else
						Return aToolURL.Replace("index.html", CommandName & ".html")
					End If
				End If
			Else
				' Same chain for web help, with two differences: the third candidate is the
				' unversioned page under the release URL, and a command is passed as a query
				' string.
				StartURL = HelpURLTools & "/" & ToolName & "_" & ToolVersion.ToString & "/index.html"
				aToolURL = StartURL
				If Not InternetHelper.URLExists(aToolURL) Then
					aToolURL = HelpURLToolsDefault & "/" & ToolName & "_" & ToolVersion.ToString & "/index.html"
					If Not InternetHelper.URLExists(aToolURL) Then
						aToolURL = HelpURLRelease & "/" & ToolName & "/index.html"
						If Not InternetHelper.URLExists(aToolURL) Then
							aReleaseFile = True
							aToolURL = HelpURLRelease & "/" & HelpURLReleaseInfo & "/" & ToolName & ".html"
							If Not InternetHelper.URLExists(aToolURL) Then
								aToolURL = ""
							End If
						End If
					End If
				End If

				If aToolURL = "" Then
					Return aToolURL
				Else
					If CommandName = "" Then
						Return aToolURL
					Else
						If aReleaseFile Then
							Dim aReleaseURLCheck As String = HelpURLRelease & "/" & HelpURLReleaseInfo & "/" & ToolName & CommandName & ".html"
							If Not InternetHelper.URLExists(aReleaseURLCheck) Then
								Return aToolURL & "#" & CommandName
							Else
								Return aReleaseURLCheck
							End If
						Else
							Return aToolURL & "?" & CommandName & ".html"
						End If
					End If
				End If
			End If
		Else 'Has tool help file
			Return aToolURL
		End If
	End Function

	''' <summary>
	''' Builds a file: URL under the local Docs folder set by SetToolsPath; an empty ToolHelp gives
	''' "".
	''' </summary>
	Friend Function GetLocalHelpURL(ToolName As String, ToolHelp As String) As String
		If ToolHelp = "" Then
			Return ""
		Else
			Return "file:" & Path.Combine(_HelpPath, ToolHelp)
		End If
	End Function

#Region "InitTools"
	''' <summary>
	''' Order matters: tools are read first, then licenses are checked so every tool is present,
	''' then the license summary is set, then enabled tools are initialised. Passing an add-in
	''' object marks this instance as running inside the add-in.
	''' </summary>
	Friend Sub LoadPBUSETools(SEAppl As SolidEdgeFramework_VALRETIA.Application, SEAddin As ISEAddInEx, ThisLicenses As VALRETIATools_Licenses, Initialize As Boolean,
			MyNLS As NLS)
		If SEAddin IsNot Nothing Then _AddinActive = True
		If _ToolPath = "" Then Return

		_RibbonTabName = GetNlsWithDefault(MyNLS, "VALRETIAToolsAddin.RibbonTabName", MENU_NAME)
		_RibbonTabName &= " BETA"

		_Logger.Info("Test mode = " & TestMode.ToString)
		' Lowers this class's log level to Debug so the debug lines below appear.
		If TestMode Then
			CType(_Logger.Logger, log4net.Repository.Hierarchy.Logger).Level = Core.Level.Debug
		End If
		_Logger.Info("Read tools...")
		If TestMode Then _Logger.Debug("Look for Tools in: " & ToolPath)
		' ReadTools restarts its automatic keys at 100 on each call, and those keys would collide
		' with the keys of an earlier load.
		If Count <> 0 Then Clear()
		_ToolErrors = ReadTools(_Culture, True, TestMode)
		_Logger.Info(CType(Count, String) & " Tools found.")
		If _ToolErrors <> "" Then
			_Logger.Warn("Errors: " & _ToolErrors)
		End If
		NeedsAnyLicense = SetAllToolLicenses(ThisLicenses)
		AnyToolEnabled = False
		LicenseErrorText = ""
		LicenseCount = 0
		' Without a license object, the mode keeps its previous value and the counts stay 0. Valid
		' time-limited licenses report the days left. Invalid licenses force mode Undefined and
		' expose the error text only when some tool needs a license. A valid normal license counts
		' as one.
		If ThisLicenses IsNot Nothing Then
			ToolLicenseMode = ThisLicenses.LicenseForm
			If ThisLicenses.ValidLicenses And ThisLicenses.LicenseForm <> VALRETIATools_Licenses.ELicenseForm.Normal Then
				LicenseDaysLeft = ThisLicenses.DaysToLicenseEnd(Now())
				LicenseCount = ThisLicenses.LicenseCount
				If LicenseDaysLeft <= 0 Then
					_Logger.Warn("License period expired")
				ElseIf ThisLicenses.LicenseForm = VALRETIATools_Licenses.ELicenseForm.Demo Then
					LicenseWarnThreshold = 5
				ElseIf ThisLicenses.LicenseForm = VALRETIATools_Licenses.ELicenseForm.Subscription Then
					LicenseWarnThreshold = 14
				End If
			ElseIf Not ThisLicenses.ValidLicenses Then
				LicenseDaysLeft = 0
				ToolLicenseMode = VALRETIATools_Licenses.ELicenseForm.Undefined
				If NeedsAnyLicense Then
					LicenseErrorText = ThisLicenses.LicenseErrorText
					_Logger.Warn(String.Format("Tools found that need a license. License problem: {0}", ThisLicenses.LicenseErrorText))
				End If
			Else
				LicenseCount = 1
			End If
		End If

		'Init the tools
		_Logger.Info("InitTools...")
		Dim aActiveToolCount As Integer = 0
		' A tool counts as active only when it is both enabled and initialised. A failed
		' initialisation is logged and shown in a message box, but the loop continues.
		For Each aTool As SEAddinToolInfo In _SEAddinTools.Values
			If Initialize And aTool.Enabled Then
				_Logger.Debug(String.Format("Initialize Tool {0}", aTool.ToolName))
				aTool.DoInitialize(SEAppl, SEAddin, _GlobalPrefPath, _HelpPath)
				If Not aTool.IsInitalised Then
					_Logger.Warn(GetNlsWithDefault(MyNLS, "VALRETIAToolsAddin.ToolInitFail", "Init failed: ", aTool.ToolName))
					MsgBox(GetNlsWithDefault(MyNLS, "VALRETIAToolsAddin.ToolInitFail", "Init failed: ", aTool.ToolName), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
				End If
			End If
			_Logger.Info("Tool (" & aTool.ToolIndex.ToString & ") " & aTool.ToolName &
							 vbTab & "Key: " & aTool.ToolKeyIndex.ToString &
							 vbTab & "Enabled: " & aTool.Enabled.ToString &
							 vbTab & "AssemblyName: " & aTool.AsmName &
							 vbTab & "Version:" & aTool.AsmVersion &
							 vbTab & "UID:" & aTool.ToolKey &
							 vbTab & "License: " & aTool.LicenseStatus.ToString &
							 vbTab & "initialized: " & aTool.IsInitalised.ToString)
			If aTool.Enabled Then
				If aTool.IsInitalised Then
					AnyToolEnabled = True
					aActiveToolCount += 1
				End If
				_Logger.Debug(aTool.ToolShortName & " has " & aTool.CommandCount & " commands, Init " &
								  IIf(aTool.IsInitalised, "OK", "failed"))
				If aTool.ToolGlobalPrefTypes.Count > 0 Then
					_Logger.Debug(" -- Global Preference Types: ")
					For Each aGPrefType As Type In aTool.ToolGlobalPrefTypes
						_Logger.Debug(" --> " & aGPrefType.Name)
					Next
				End If
			Else
				_Logger.Debug(aTool.ToolShortName & " is disabled")
			End If
		Next

		If Not AnyToolEnabled Then
			_Logger.Warn("No tool enabled!")
		End If
		_Logger.Info($"Found {aActiveToolCount} active tools")

	End Sub

	''' <summary>
	''' Returns Nothing for a missing key, unlike Item, which throws.
	''' </summary>
	Friend Function GetToolInfoByIndex(Index As Integer) As SEAddinToolInfo
		If _SEAddinTools.ContainsKey(Index) Then
			Return _SEAddinTools(Index)
		Else
			Return Nothing
		End If
	End Function

	Friend Function GetToolInfoByShortName(Name As String) As SEAddinToolInfo
		If _SEAddinToolNames.ContainsKey(Name) Then
			Return _SEAddinToolNames(Name)
		Else
			Return Nothing
		End If
	End Function

	''' <summary>
	''' Re-reads each tool's enabled state in key order.
	''' </summary>
	Friend Sub RefreshAllEnabled(ThisVersion As Integer)
		For i As Integer = 0 To _SEAddinTools.Count - 1
			_SEAddinTools.Values(i).GetEnabled()
		Next
	End Sub

	''' <summary>
	''' Builds a fingerprint of the ribbon from the tab name plus, for each enabled tool, its key
	''' and every command's name, group, icon, style, status bar text and tooltip. Groups and the
	''' other lists are indexed by command position, so each needs at least as many entries as
	''' Commands. ForceUpdate hashes the current time instead, so the result almost always differs.
	''' </summary>
	Friend Function GetToolsHashCode(ForceUpdate As Boolean) As Integer
		Dim [aS] As New System.Text.StringBuilder
		If ForceUpdate Then
			[aS].Append(Now().ToString)
		Else
			[aS].Append(_RibbonTabName)
			For i As Integer = 0 To _SEAddinTools.Count - 1
				With _SEAddinTools.Values(i)
					If .Enabled Then
						[aS].Append(.ToolKey)
						For c As Integer = 0 To .Commands.Count - 1
							[aS].Append(.Commands(c))
							[aS].Append(.Groups(c))
							[aS].Append(.Icons(c))
							[aS].Append(.CommandStyles.Item(c).ToString)
							[aS].Append(.StatusBarTexts.Item(c).ToString)
							[aS].Append(.ToolTipTexts.Item(c).ToString)
						Next
					End If
				End With
			Next
		End If
		Return [aS].ToString.GetHashCode
	End Function

	''' <summary>
	''' Stores the license object and lets each tool that needs a license check itself against it.
	''' Returns True if at least one tool needs a license, whether or not that check passed.
	''' </summary>
	Friend Function SetAllToolLicenses(ThisLicenses As VALRETIATools_Licenses) As Boolean
		Dim aNeedsLicense As Boolean = False
		_ToolLicenses = ThisLicenses
		For i As Integer = 0 To _SEAddinTools.Count - 1
			If _SEAddinTools.Values(i).NeedsLicense Then
				aNeedsLicense = True
				_SEAddinTools.Values(i).CheckLicense(ThisLicenses)
			End If
		Next
		Return aNeedsLicense
	End Function

	Friend Sub Clear()
		_SEAddinTools.Clear()
		_SEAddinToolNames.Clear()
	End Sub

#End Region

#Region "NLS"
	''' <summary>
	''' With an NLS object, the key is looked up with up to two substitution strings; if GetNLString
	''' reports a nonzero count, the key itself is returned. Without NLS, the default text is
	''' returned as it is, without the substitution strings.
	''' </summary>
	Friend Function GetNlsWithDefault(NlsIn As NLS,
											NlsKey As String,
											DefaultText As String,
											PString1 As String,
											PString2 As String) As String
		Dim aNoStringCount As Integer
		If NlsIn IsNot Nothing Then
			Dim aTempString As String = NlsIn.GetNLString(NlsKey, aNoStringCount, {PString1, PString2})
			If aNoStringCount > 0 Then
				Return NlsKey
			Else
				Return aTempString
			End If
		Else
			Return DefaultText
		End If
	End Function

	''' <summary>
	''' Convenience overloads that pass "" for the missing substitution strings.
	''' </summary>
	Friend Function GetNlsWithDefault(NlsIn As NLS,
											NlsKey As String,
											DefaultText As String,
											PString As String) As String
		Return GetNlsWithDefault(NlsIn, NlsKey, DefaultText, PString, "")
	End Function

	Friend Function GetNlsWithDefault(NlsIn As NLS,
											NlsKey As String,
											DefaultText As String) As String
		Return GetNlsWithDefault(NlsIn, NlsKey, DefaultText, "")
	End Function

#End Region


	''' <summary>
	''' Hidden for all users only when the value is exactly "1"; any read error means the message is
	''' shown.
	''' </summary>
	Friend Function IsAllUsersVersionMessageHidden() As Boolean
		Dim aValue As String = "0"
		Try
			aValue = Microsoft.Win32.Registry.GetValue(SEAddinToolInfo.ToolsRegistryPath(False), REG_VAL_NO_VERS_MESSAGE, "0").ToString
		Catch ex As Exception
			'ignore: assume "show message"
		End Try
		Return (aValue = "1")
	End Function

	Friend Function IsMyVersionMessageHidden() As Boolean
		Dim aHidden As Boolean
		Try
			aHidden = Version.Parse(Microsoft.Win32.Registry.GetValue(SEAddinToolInfo.ToolsRegistryPath(True), REG_VAL_NO_VERS_MESSAGE, "0").ToString).CompareTo(SetupVersion) = 0
		Catch ex As Exception
			'ignore: version mismatch therefore (assume "show message")
		End Try
		Return aHidden
	End Function

	''' <summary>
	''' Writes "0" to show the message and "1" to hide it, matching IsAllUsersVersionMessageHidden.
	''' </summary>
	Friend Sub SetShowAllUsersVersionMessage(MessageOn As Boolean)
		Dim aPath As String = SEAddinToolInfo.ToolsRegistryPath(False)
		Dim aValue As String = IIf(MessageOn, "0", "1")
		Try
			Microsoft.Win32.Registry.SetValue(aPath, REG_VAL_NO_VERS_MESSAGE, aValue)
		Catch ex As Exception
			'ignore, just don't set the value
		End Try
	End Sub

	''' <summary>
	''' Showing stores "", which IsMyVersionMessageHidden cannot parse and so treats as shown.
	''' Hiding stores the current setup version.
	''' </summary>
	Friend Sub SetShowMyVersionMessage(MessageOn As Boolean)
		Dim aPath As String = SEAddinToolInfo.ToolsRegistryPath(True)
		Try
			If MessageOn Then
				Microsoft.Win32.Registry.SetValue(aPath, REG_VAL_NO_VERS_MESSAGE, "")
			Else 'hide this version
				Microsoft.Win32.Registry.SetValue(aPath, REG_VAL_NO_VERS_MESSAGE, SetupVersion.ToString)
			End If
		Catch ex As Exception
			'ignore, just don't set the value
		End Try
	End Sub

	Private Function GetCurrentSEVersion() As Version
		Dim SEInstallData As SEInstallData = Nothing
		Dim SEVersion As Version = Nothing

		Try
			SEInstallData = New SEInstallDataClass
			Dim aVersion As String = SEInstallData.GetVersion
			If aVersion.Contains(" ") Then
				aVersion = aVersion.Substring(0, aVersion.IndexOf(" "c))
			End If
			SEVersion = New Version(aVersion)
		Catch ex As Exception
			SEVersion = New Version("0.0.0.0")
		Finally
			If SEInstallData IsNot Nothing Then
				System.Runtime.InteropServices.Marshal.ReleaseComObject(SEInstallData)
				SEInstallData = Nothing
			End If
		End Try
		Return SEVersion
	End Function

	''' <summary>
	''' Reads the setup version from the uninstall entry. It returns Nothing when the entry is
	''' missing, empty or unparsable.
	''' </summary>
	Private Function GetSetupVersion() As Version
		Dim aVersion As String = ""
		Try
			aVersion = Microsoft.Win32.Registry.GetValue(REG_VALRETIA_UNINST, REG_VALRETIA_VERS, "").ToString
			If aVersion <> "" Then
				Return New Version(aVersion)
			Else
				Return Nothing
			End If
		Catch ex As Exception
			'ignore
			Return Nothing
		End Try
	End Function


	''' <summary>
	''' Chooses the working culture. A stored user value wins; otherwise the Solid Edge culture is
	''' used, or the OS UI culture if that is unknown too. _UseSECulture ends True whenever the
	''' registry read returned no value. Example: with no stored value and Solid Edge in en-US, the
	''' result is en-US, and "" is written back.
	''' </summary>
	Private Sub GetLanguage(SEMainVer As Integer)
		Dim SEInstallData As SEInstallData = Nothing
		Dim aOSLang As String = ""
		Dim aRegLang As String = ""
		_CultureSE = ""
		_UseSECulture = False
		_Culture = ""
		_CultureSource = ""

		Dim aBase As String = SEAddinToolInfo.ToolsRegistryPath(True)
		Try
			aRegLang = Microsoft.Win32.Registry.GetValue(aBase, REG_VAL_STD_CULTURE, "").ToString
			If aRegLang = "" Then
				_UseSECulture = True
				aRegLang = ""
			End If
		Catch ex As Exception
			'ignore
		End Try

		aOSLang = Globalization.CultureInfo.CurrentUICulture.Name
		_CultureSource = ("OS: " & aOSLang)
		If aRegLang <> "" Then
			_CultureSource &= (", HKEY_CURRENT_USER: " & aRegLang)
		End If
		Try
			SEInstallData = New SEInstallDataClass
			' First read as the installed language, then replaced below by the runtime language
			' for main versions 110 and up.
			_CultureSE = Globalization.CultureInfo.GetCultureInfo(SEInstallData.GetLanguageID).Name
			If SEMainVer >= 110 Then
				_CultureSE = Globalization.CultureInfo.GetCultureInfo(CType(SEInstallData, ISEInstallData).GetRuntimeLanguageID).Name
				_CultureSource &= (", SE Runtime: " & _CultureSE)
			Else
				_CultureSource &= (", SE: " & _CultureSE)
			End If

			If SEInstallData IsNot Nothing Then System.Runtime.InteropServices.Marshal.ReleaseComObject(SEInstallData)
		Catch
			'ignore
		End Try
		If aRegLang = "" And _CultureSE = "" Then
			_Culture = aOSLang
			aRegLang = aOSLang
		End If

		If aRegLang = "" And _CultureSE <> "" Then
			Try
				Microsoft.Win32.Registry.SetValue(aBase, REG_VAL_STD_CULTURE, "")
				_Culture = _CultureSE
			Catch ex As Exception
				'ignore, remove first startup setting
			End Try
			_UseSECulture = True
			Exit Sub
		End If

		_Culture = aRegLang
	End Sub


	''' <summary>
	''' A folder named "tools" (in any case) is itself the tools folder, and its parent is the base.
	''' Any other folder is the base, with a "Tools" subfolder. Example: D:\Inst\Tools and D:\Inst
	''' both give base D:\Inst and tools folder D:\Inst\Tools. A missing folder gives "" for both.
	''' </summary>
	Public Function GetToolBasePath(startPath As String, ByRef toolsPath As String) As String
		toolsPath = ""
		Dim aBasePath As String = ""

		If Not Directory.Exists(startPath) Then
			Return ""
		End If

		If Path.GetFileName(startPath).ToLower = "tools" Then
			aBasePath = Directory.GetParent(startPath).FullName
			toolsPath = startPath
		Else
			aBasePath = startPath
			toolsPath = Path.Combine(startPath, "Tools")
		End If
		Return aBasePath
	End Function

	''' <summary>
	''' Reads the saved folder for the given main version and flags whether it lies on the network.
	''' Empty or unreadable values give "" and False.
	''' </summary>
	Private Function GetSavedGlobalPath(mainVersion As Integer, ByRef isPathOnNetwork As Boolean) As Object
		Dim aValue As String = ""
		Dim aPath As String = SEAddinToolInfo.ToolsRegistryPath(False, mainVersion)

		isPathOnNetwork = False
		Try
			aValue = Microsoft.Win32.Registry.GetValue(aPath, REG_VAL_GLOB_PREF_PATH, "").ToString
			If aValue = "" Then
				Return ""
			End If
			isPathOnNetwork = VALRETIANetwork.IsNetworkPath(aValue)
		Catch ex As Exception
			'keep aValue empty
			aValue = ""
		End Try
		Return aValue
	End Function

	''' <summary>
	''' Four cases. Nothing saved: the default is used. A saved network folder that is unreachable:
	''' it is kept, for offline handling. A saved local folder that is missing: the default is used
	''' and isFallbackToDefault is set. An existing saved folder: it is used. When a folder is
	''' saved, pathExists reflects that folder.
	''' </summary>
	Private Function GetSavedOrDefaultPath(savedPath As String, defaultPath As String, isNetworkPath As Boolean, ByRef pathExists As Boolean, ByRef isFallbackToDefault As Boolean) As Object
		pathExists = False
		isFallbackToDefault = False
		If savedPath = "" Then 'nothing set, use default
			pathExists = Directory.Exists(defaultPath)
			Return defaultPath
		Else 'something saved in Registry
			pathExists = Directory.Exists(savedPath)
			If isNetworkPath And Not pathExists Then 'Offline
				Return savedPath
			ElseIf Not pathExists Then 'fallback to default in installation folder
				isFallbackToDefault = True
				Return defaultPath
			Else 'OK, so far
				Return savedPath
			End If
		End If
	End Function

	''' <summary>
	''' A local copy under the user's roaming application data is needed only for network folders;
	''' otherwise the result is "".
	''' </summary>
	Private Function GetGlobalOfflinePath(globalPathOnNetwork As Boolean) As Object
		Dim aPath As String = ""
		If globalPathOnNetwork Then
			aPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
			aPath = Path.Combine(aPath, PRIVATE_CONFIG_FILE_SUB_PATH)
			aPath = Path.Combine(aPath, PRIVATE_CONFIG_OFFLINE_SUB_PATH)
		End If
		Return aPath
	End Function

	''' <summary>
	''' An unreachable network folder is replaced by the offline copy if ManageOnlineStatus finds a
	''' valid sync date; it then counts as found and offline, and otherwise "" results. A reachable
	''' network folder is first copied into the offline folder, and the offline folder is what is
	''' returned. For local folders, the sync state is cleared and the folder is returned as given.
	''' </summary>
	Private Function GetFinalGlobalPath(globalPath As String, isNetworkPath As Boolean, offlinePath As String, ByRef globalPathFound As Boolean, ByRef isOffline As Boolean) As String
		Dim aPath As String = globalPath
		isOffline = False
		If Not globalPathFound And isNetworkPath Then 'Offline
			If offlinePath <> "" Then
				aPath = ManageOnlineStatus(False, globalPath, offlinePath)
				isOffline = (aPath <> "")
				globalPathFound = isOffline  'use offline Folder
			Else
				aPath = ""
			End If
			Return aPath
		Else 'OK, so far
			If offlinePath <> "" Then
				If Not Directory.Exists(offlinePath) Then
					Directory.CreateDirectory(offlinePath)
				End If
				aPath = ManageOnlineStatus(True, globalPath, offlinePath)
			Else
				ClearOnlineStatus()
				isOffline = False
				aPath = globalPath
			End If
			Return aPath
		End If
	End Function

	''' <summary>
	''' Online, it copies every top-level file and the Languages subfolder into the offline folder,
	''' overwriting files and clearing read-only flags. The sync date is recorded only if every copy
	''' succeeded, and any failure clears the sync record; the offline folder is returned either
	''' way. Offline, it returns the offline folder only when a parseable sync date exists, and ""
	''' otherwise.
	''' </summary>
	Private Function ManageOnlineStatus(isOnline As Boolean, sourcePath As String, offlinePath As String) As String
		Dim aPath As String = SEAddinToolInfo.ToolsRegistryPath(True, _SEMainVersion)
		Dim aValue As String = offlinePath
		If isOnline Then
			_Logger.Info("Global preferences isOnline")
			If Directory.Exists(offlinePath) Then
				Dim aCopySuccess As Boolean = True
				Dim aCount As Integer = 0
				For Each aFile In New DirectoryInfo(sourcePath).GetFiles
					Try
						_Logger.DebugFormat("Copy {0} to {1}", aFile.Name, offlinePath)
						aFile.CopyTo(Path.Combine(offlinePath, aFile.Name), True)
						RemoveReadOnlyAttribute((Path.Combine(offlinePath, aFile.Name)))
						aCount += 1
					Catch ex As Exception
						_Logger.ErrorFormat("Global preferences Copy Error: {0}", ex.Message)
						aCopySuccess = False
					End Try
				Next
				Dim aSourceLanguagesPath As String = Path.Combine(sourcePath, "Languages")
				Dim aDestLanguagesPath As String = Path.Combine(offlinePath, "Languages")
				If Directory.Exists(aSourceLanguagesPath) Then
					If Not Directory.Exists(aDestLanguagesPath) Then Directory.CreateDirectory(aDestLanguagesPath)
					For Each aFile In New DirectoryInfo(aSourceLanguagesPath).GetFiles
						Try
							_Logger.DebugFormat("Copy {0} to {1}", aFile.Name, aDestLanguagesPath)
							aFile.CopyTo(Path.Combine(aDestLanguagesPath, aFile.Name), True)
							RemoveReadOnlyAttribute(Path.Combine(aDestLanguagesPath, aFile.Name))
							aCount += 1
						Catch ex As Exception
							_Logger.ErrorFormat("Global preferences Copy Error: {0}", ex.Message)
							aCopySuccess = False
						End Try
					Next
				End If
				If aCopySuccess Then
					Try
						' Registry.SetValue stores a Date or Boolean in its string form. The
						' offline branch reads that string back and converts it using the current
						' culture.
						Microsoft.Win32.Registry.SetValue(aPath, REG_VAL_GLOB_SYNC_Date, Now())
						Microsoft.Win32.Registry.SetValue(aPath, REG_VAL_GLOB_OFFLINE, Not isOnline)
					Catch ex As Exception
						'ignore, just don't set the value
					End Try
					_Logger.InfoFormat("{0} global preference files copied", aCount.ToString)
				Else
					ClearOnlineStatus()
				End If
			End If
		Else
			Dim aDateStr As String = ""
			Dim aDate As Date
			Try
				' A missing key gives Nothing, which VB compares equal to "", so it takes the
				' no-date path.
				aDateStr = CType(Microsoft.Win32.Registry.GetValue(aPath, REG_VAL_GLOB_SYNC_Date, ""), String)
			Catch ex As Exception
				'ignore
			End Try
			If aDateStr <> "" Then
				Dim aInterval As TimeSpan
				Try
					aDate = CType(aDateStr, Date)
					' Returning here still runs the Finally block. The offline flag is therefore
					' set on both the success path and the date-error path; the offline hours and
					' a possible reset of the sync date only on the success path.
					Return aValue
				Catch ex As Exception 'Date format error
					aValue = ""
					_OfflineHours = 0
					Return aValue
				Finally
					Try
						Microsoft.Win32.Registry.SetValue(aPath, REG_VAL_GLOB_OFFLINE, Not isOnline)
						'adjust last sync date to avoid a very old default date 
						'after absence of 801 days a 32-Bit Day range is exeeded
						Dim aNowUTC As DateTime = Now()
						aNowUTC = aNowUTC.ToUniversalTime
						aInterval = aNowUTC.Subtract(aDate.ToUniversalTime)
						' The hours are converted from Double to Integer by rounding. Example: a
						' last sync 50 hours ago gives 50 hours, logged as 2 days. A negative
						' value means the stored date lies in the future, so it is reset to now.
						If aValue <> "" Then _OfflineHours = aInterval.TotalHours
						If _OfflineHours < 0 Then
							Microsoft.Win32.Registry.SetValue(aPath, REG_VAL_GLOB_SYNC_Date, Now())
						End If
					Catch ex As Exception
						'ignore
					End Try
					_Logger.InfoFormat("Global preferences Offline for {0} days (total {1} hours)",
												aInterval.Days, aInterval.TotalHours)
				End Try

			End If
			aValue = ""
			_OfflineHours = 0
		End If
		Return aValue
	End Function

	''' <summary>
	''' Clears only the read-only bit and keeps the other attributes; returns False instead of
	''' throwing.
	''' </summary>
	Private Function RemoveReadOnlyAttribute(path As String) As Boolean
		Try
			Dim aTempAttributes As FileAttributes = System.IO.File.GetAttributes(path)
			aTempAttributes = (aTempAttributes And (Not FileAttributes.ReadOnly))
			File.SetAttributes(path, aTempAttributes)
			Return True
		Catch
			Return False
		End Try
	End Function

	''' <summary>
	''' Forgets the last sync, so a later offline start finds no date and gets no offline folder.
	''' </summary>
	Private Sub ClearOnlineStatus()
		Dim aPath As String = SEAddinToolInfo.ToolsRegistryPath(True, _SEMainVersion)
		Try
			Microsoft.Win32.Registry.SetValue(aPath, REG_VAL_GLOB_SYNC_Date, "")
			Microsoft.Win32.Registry.SetValue(aPath, REG_VAL_GLOB_OFFLINE, False)
		Catch ex As Exception
			'ignore, just don't set the value
		End Try
	End Sub


	''' <summary>
	''' Collects every DLL under startDir, including subfolders, skipping any whose full path
	''' contains "interop" in any case. A scan error is logged and shown to the user instead of
	''' being thrown.
	''' </summary>
	Private Sub GetToolFiles(startDir As String, fileList As ObjectModel.Collection(Of String))
		If TestMode Then _Logger.Debug(Reflection.MethodInfo.GetCurrentMethod.Name)
		Try
			For Each aFile As String In My.Computer.FileSystem.GetFiles(startDir, Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories, "*.dll")
				If Not aFile.ToLower.Contains("interop") Then fileList.Add(aFile)
			Next
		Catch ex As Exception
			_Logger.Error("Tools directory?")
			MsgBox("Tools directory? " & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
		End Try
	End Sub

	''' <summary>
	''' Builds both lookups from the DLLs under the tools folder and returns the load problems as
	''' CR/LF-prefixed lines. Each file SEAddinToolInfo recognises as a tool is placed by its
	''' declared index. Index 0 gets the next automatic key from 100 up, and tools past key 199 are
	''' skipped without a message. Indexes 1 to 99 keep their value; higher ones are reported.
	''' Example: three tools declaring 0 become keys 100, 101 and 102.
	''' </summary>
	Private Function ReadTools(Culture As String, UseExactType As Boolean, isTestMode As Boolean) As String
		Dim aToolError As String = ""
		Dim aFileList As ObjectModel.Collection(Of String)
		Dim aIndex As Integer
		' Starts one below the first automatic key and is incremented before use.
		Dim aCount As Integer = 99
		Dim aTool As SEAddinToolInfo
		Dim aDoubleFlag As Boolean

		If TestMode Then _Logger.Debug(Reflection.MethodInfo.GetCurrentMethod.Name)
		aFileList = New ObjectModel.Collection(Of String)
		If _ToolPath = "" Then
			aToolError = "Directory not set"
			Return aToolError
		End If
		GetToolFiles(_ToolPath, aFileList)
		_Logger.Info("Tools Path: " & _ToolPath & ", found " & aFileList.Count & " files")

		aToolError = ""
		' Shared settings read by every SEAddinToolInfo created below.
		SEAddinToolInfo.UseExactType = UseExactType
		SEAddinToolInfo.CurrentSEVersion = _SEMainVersion
		For Each aAssemblyName As String In aFileList
			aTool = New SEAddinToolInfo(aAssemblyName, Culture, isTestMode)
			If aTool.IsAddinTool Then
				If aTool.ToolShortName <> "" Then

					aDoubleFlag = _SEAddinToolNames.ContainsKey(aTool.ToolShortName)
					' The name lookup holds only tools that are in the indexed list. A later file
					' with the same name that replaces the indexed entry below replaces it in
					' this lookup as well.

					aTool.GetEnabled()
					If aTool.ToolIndex = 0 Then
						If aDoubleFlag Then
							aToolError &= vbCrLf & """" & aTool.ToolShortName & """ double tool name, file: " &
										   aAssemblyName & "(" & _SEAddinToolNames(aTool.ToolShortName).AsmName & ")"
						Else
							aCount += 1
							If aCount < 200 Then
								aTool.ToolKeyIndex = aCount
							Else
								Continue For
							End If
							_SEAddinTools.Add(aCount, aTool)
							_SEAddinToolNames.Add(aTool.ToolShortName, aTool)
						End If
					ElseIf aTool.ToolIndex < 100 Then
						aIndex = aTool.ToolIndex
						If Not _SEAddinTools.ContainsKey(aIndex) Then
							If aDoubleFlag Then
								aToolError &= vbCrLf & """" & aTool.ToolShortName & """ double tool name, file: " &
										   aAssemblyName & "(" & _SEAddinToolNames(aTool.ToolShortName).AsmName & ")"
							Else
								_SEAddinTools.Add(aIndex, aTool)
								_SEAddinToolNames.Add(aTool.ToolShortName, aTool)
							End If
						ElseIf aTool.ToolShortName = _SEAddinTools(aIndex).ToolShortName Then
							If aTool.ToolSEVersion > _SEAddinTools(aIndex).ToolSEVersion Then
								_SEAddinTools.Remove(aIndex)
								_SEAddinTools.Add(aIndex, aTool)
								_SEAddinToolNames(aTool.ToolShortName) = aTool
							ElseIf aTool.ToolSEVersion = _SEAddinTools(aIndex).ToolSEVersion Then
								aToolError &= (vbCrLf & String.Format("Tool {0} already loaded with same name " &
								"and version = {1}, file {2} ",
																					 aTool.AsmName,
																					 _SEAddinTools(aIndex).AsmName,
																					 aAssemblyName))
							End If
						Else
							aToolError &= (vbCrLf & String.Format("Tool {0} already loaded with same index, found tool = {1}, file = {2} ",
																		 aTool.AsmName, _SEAddinTools(aIndex).AsmName, aAssemblyName))
						End If
					Else
						aToolError &= (vbCrLf & String.Format("Tool {0} wrong tool index = {1}, file = {2} ",
																						aTool.AsmName, aTool.ToolIndex, aAssemblyName))
					End If
				Else
					aToolError &= (vbCrLf & String.Format("Tool {0}, Index {1} no tool name found, file = {2} ",
															aTool.AsmName, aTool.ToolIndex, aAssemblyName))
				End If
			End If
		Next
		Return aToolError
	End Function

	''' <summary>
	''' Takes the help root from the registry, per Solid Edge main version, or from the built-in web
	''' default. It then builds the URL set by checking folders for file: roots and by formula for
	''' other roots.
	''' </summary>
	Private Sub GetWebHelpURL(Culture As String)
		Dim aValue As String = ""
		Dim aPath As String = SEAddinToolInfo.ToolsRegistryPath(False, SEMainVersion)
		Try
			aValue = Microsoft.Win32.Registry.GetValue(aPath, REG_VAL_HELP_URL, REG_VAL_HELP_URL_DEFAULT).ToString
		Catch ex As Exception
			'use Web Help, if Release URL was not set in registry
			aValue = REG_VAL_HELP_URL_DEFAULT
		End Try

		If aValue.ToLower.StartsWith("file:") Then
			GetLocalHTMLHelpPath(aValue, Culture)
		Else
			GetWebHTMLHelpPath(aValue, Culture)
		End If
	End Sub

	''' <summary>
	''' Pure string building with no existence checks. Example: with root R, main version 100 and
	''' culture en-US, the release URL is R/PBUSETOOLS100/en-US and the tools URL is
	''' R/PBUSETOOLS/en-US, with de-DE variants as the defaults.
	''' </summary>
	Private Sub GetWebHTMLHelpPath(startURL As String, cultureName As String)
		_HelpURLBase = startURL
		_HelpURLRelease = _HelpURLBase & String.Format(DEFAULT_HELP_URL_SUBDIR_FORMAT, SEMainVersion, cultureName)
		_HelpURLReleaseDefault = _HelpURLBase & String.Format(DEFAULT_HELP_URL_SUBDIR_FORMAT, SEMainVersion, _DefaultCulture)
		_HelpURLTools = _HelpURLBase & String.Format(DEFAULT_HELP_URL_SUBDIR_FORMAT, "", cultureName)
		_HelpURLToolsDefault = _HelpURLBase & String.Format(DEFAULT_HELP_URL_SUBDIR_FORMAT, "", _DefaultCulture)
		' Example: setup version 3.7 gives ReleaseInfo_7.
		_HelpURLReleaseInfo = String.Format(RELEASE_FILE_NAME_FORMAT, SetupVersion.Minor)
	End Sub

	''' <summary>
	''' Unlike the web variant, each URL is set only when its folder exists, so missing folders
	''' leave "". The release folder comes from the chosen culture, else the default culture. Within
	''' each culture, the current ReleaseInfo folder is preferred over ReleaseInfo_0.
	''' </summary>
	Private Sub GetLocalHTMLHelpPath(StartURL As String, Culture As String)
		Dim aHelpDir As String
		_HelpURLBase = "" : _HelpURLRelease = "" : _HelpURLReleaseDefault = "" : _HelpURLTools = "" : _HelpURLToolsDefault = ""

		aHelpDir = StartURL
		If StartURL.ToLower.StartsWith("file:///") Then
			aHelpDir = StartURL.Substring("file:///".Length)
		ElseIf StartURL.ToLower.StartsWith("file:") Then
			aHelpDir = StartURL.Substring("file:".Length)
		End If
		_HelpURLReleaseInfo = String.Format(RELEASE_FILE_NAME_FORMAT, SetupVersion.Minor)

		If Directory.Exists(aHelpDir) Then
			' Backslashes become slashes so the URLs appended below form one uniform path.
			_HelpURLBase = StartURL.Replace("\"c, "/"c)
			Dim aCulturePath As String = ""
			Dim aDefREleaseInfoStub As String = String.Format(RELEASE_FILE_NAME_FORMAT, 0)

			aCulturePath = String.Format("PBUSETOOLS{0}\{1}", SEMainVersion, Culture)
			If Directory.Exists(Path.Combine(aHelpDir, aCulturePath)) Then
				If Directory.Exists(Path.Combine(aHelpDir, aCulturePath, _HelpURLReleaseInfo)) Then
					_HelpURLRelease = _HelpURLBase & String.Format(DEFAULT_HELP_URL_SUBDIR_FORMAT, SEMainVersion, Culture)
				ElseIf Directory.Exists(Path.Combine(aHelpDir, aCulturePath, aDefREleaseInfoStub)) Then
					' Falling back to ReleaseInfo_0 also changes HelpURLReleaseInfo, which the
					' release and command URL lookups use later.
					_HelpURLReleaseInfo = aDefREleaseInfoStub
					_HelpURLRelease = _HelpURLBase & String.Format(DEFAULT_HELP_URL_SUBDIR_FORMAT, SEMainVersion, Culture)
				End If
			ElseIf Culture = _DefaultCulture Then
				'not exist --> do nothing
			Else
				aCulturePath = String.Format("PBUSETOOLS{0}\{1}", SEMainVersion, _DefaultCulture)
				If Directory.Exists(Path.Combine(aHelpDir, aCulturePath)) Then
					If Directory.Exists(Path.Combine(aHelpDir, aCulturePath, _HelpURLReleaseInfo)) Then
						_HelpURLRelease = _HelpURLBase & String.Format(DEFAULT_HELP_URL_SUBDIR_FORMAT, SEMainVersion, _DefaultCulture)
					ElseIf Directory.Exists(Path.Combine(aHelpDir, aCulturePath, aDefREleaseInfoStub)) Then
						_HelpURLReleaseInfo = aDefREleaseInfoStub
						_HelpURLRelease = _HelpURLBase & String.Format(DEFAULT_HELP_URL_SUBDIR_FORMAT, SEMainVersion, _DefaultCulture)
					End If
				End If
			End If

			aCulturePath = String.Format("PBUSETOOLS{0}\{1}", "", Culture)
			If Directory.Exists(Path.Combine(aHelpDir, aCulturePath)) Then
				_HelpURLTools = _HelpURLBase & String.Format(DEFAULT_HELP_URL_SUBDIR_FORMAT, "", Culture)
			End If

			' The default-culture tools folder replaces this value only for other cultures, and
			' only when that folder exists.
			_HelpURLToolsDefault = _HelpURLTools
			If Culture <> _DefaultCulture Then
				aCulturePath = String.Format("PBUSETOOLS{0}\{1}", "", _DefaultCulture)
				If Directory.Exists(Path.Combine(aHelpDir, aCulturePath)) Then
					_HelpURLToolsDefault = _HelpURLBase & String.Format(DEFAULT_HELP_URL_SUBDIR_FORMAT, "", _DefaultCulture)
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Queries the Solid Edge version again instead of using the cached one.
	''' </summary>
	Private Function GetSERegBase() As String
		Dim aSEVersion As System.Version = GetCurrentSEVersion()
		Return String.Format(REG_SE_BASE, aSEVersion.Major)
	End Function


	Public Function ContainsKey(ToolKey As Integer) As Boolean
		Return _SEAddinTools.ContainsKey(ToolKey)
	End Function

	''' <summary>
	''' Returns the key's position in sorted order, or -1 when the key is absent. Keys and Values
	''' below take such a position, not a key.
	''' </summary>
	Public Function IndexOfKey(ToolKey As Integer) As Integer
		Return _SEAddinTools.IndexOfKey(ToolKey)
	End Function

	''' <summary>
	''' Throws for an unknown key; GetToolInfoByIndex returns Nothing instead.
	''' </summary>
	Public Function Item(ToolKey As Integer) As SEAddinToolInfo
		Return _SEAddinTools.Item(ToolKey)
	End Function

	Public Function Keys(index As Integer) As Integer
		Return _SEAddinTools.Keys(index)
	End Function

	Public Function Values(index As Integer) As SEAddinToolInfo
		Return _SEAddinTools.Values(index)
	End Function

End Class

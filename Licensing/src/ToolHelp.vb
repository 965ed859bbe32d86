''' <summary>
''' Support for getting and building help URL
''' </summary>
''' <remarks></remarks>
Friend Class ToolHelp
    ''' <summary>
    ''' Paired by index with _URLSub2PathPatterns: SetupWebHelp joins entry i of each array under
    ''' the base URL, so both arrays must keep the same length and order.
    ''' </summary>
    Private _URLSub1Paths As String() =
            {"vartools", "pbutools"}
    ''' <summary>
    ''' Each pattern keeps a {0} slot that later receives the major version. With a user override
    ''' URL, only these patterns are appended and the _URLSub1Paths segment is left out.
    ''' </summary>
    Private _URLSub2PathPatterns As String() =
            {"SETOOLS{0}", "PBUSETOOLS{0}"}
    ''' <summary>
    ''' {0} is the minor version. Formatting it with 0 gives the ReleaseInfo_0 folder, which is the
    ''' fallback in every release search below.
    ''' </summary>
    Private Const _ReleaseSubPathPattern As String = "ReleaseInfo_{0}"
    ''' <summary>
    ''' The tool number is padded to two digits and followed by the tool name, so tool 7 named Foo
    ''' gives /07Foo.html. It is looked up under the release info Tools folder.
    ''' </summary>
    Private Const _ToolReleaseSubPathPattern As String = "/{0:D2}{1}.html"
    Private Const _ToolSubPathDefaultPattern As String = "/{0}_{1}/index.html"
    ''' <summary>
    ''' Takes the name, version and two-letter culture, so Foo, 250, de gives
    ''' /Foo_250/de/index.html. The culture-free form above gives /Foo_250/index.html and is tried
    ''' second.
    ''' </summary>
    Private Const _ToolSubPathLocalPattern As String = "/{0}_{1}/{2}/index.html"
    Private Const RELEASE_HELP_NAME As String = "ReleaseInfo"
    Private _logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Private _CurrentCulture As String
    ''' <summary>
    ''' Holds the first two characters of the culture and is used only in tool page paths. It stays
    ''' empty when the culture is shorter than two characters.
    ''' </summary>
    Private _CultureShort As String = ""
    Private _DefaultCulture As String
    ''' <summary>
    ''' Homepage URL from the constructor; when it is not empty, the first help lookup uses it to
    ''' run SetupWebHelp lazily.
    ''' </summary>
    Private _BaseURL As String


    Private _LocalHelpPath As String = ""                       'file system path to local help files
    ''' <summary>
    ''' Only the Major of _SEVersion and the Minor of _setupVersion are used, to pick the versioned
    ''' folder and the ReleaseInfo_ folder.
    ''' </summary>
    Private _SEVersion As New Version
    Private _setupVersion As New Version

    Private _BaseHelpPath As String                             'root path for HTML help files, either web or local file path
    ''' <summary>
    ''' Start pattern of the search that succeeded, still holding its {0} slot. It is Nothing until
    ''' SetupWebHelpPaths finds a release folder, and the lookup methods read Nothing as not yet set
    ''' up.
    ''' </summary>
    Private _HelpBaseURLPattern As String
    ''' <summary>
    ''' This field and the four after it are derived together from one successful candidate in
    ''' GetWebHTMLHelpPath or GetLocalHTMLHelpPath. SetupWebHelp resets all five to empty before
    ''' each search.
    ''' </summary>
    Private _HelpURLRelease As String
    Private _HelpURLReleaseDefault As String
    Private _HelpURLToolsBase As String
    Private _HelpURLToolsBaseFallback1 As String
    Private _HelpURLToolsBaseFallback2 As String
    ''' <summary>
    ''' Private so that code outside the class must use the constructor that sets paths, versions
    ''' and cultures.
    ''' </summary>
    Private Sub New()

    End Sub
    ''' <summary>
    ''' Only stores its arguments; the search runs in SetupWebHelp or lazily on the first URL
    ''' request. culture must not be Nothing, since its Length is read.
    ''' </summary>
    Public Sub New(localHelpPath As String, baseHomepageURL As String, seVersion As Version, toolVersion As Version, culture As String, defaultCulture As String)
        _LocalHelpPath = localHelpPath
        _SEVersion = seVersion
        _setupVersion = toolVersion
        _CurrentCulture = culture
        _DefaultCulture = defaultCulture
        If culture.Length >= 2 Then
            _CultureShort = culture.Substring(0, 2)
        End If
        _BaseURL = baseHomepageURL
    End Sub

    ''' <summary>
    ''' Path to offline help if offline help is available
    ''' </summary>
    ''' <value></value>
    ''' <returns>Path to offline help, empty string if not available</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LocalHelpPath() As String
        Get
            Return _LocalHelpPath
        End Get
    End Property

    ''' <summary>
    ''' Root path for HTML help, either web or local path
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BaseHelpPath() As String
        Get
            Return _BaseHelpPath
        End Get
    End Property

    Public ReadOnly Property HelpURLRelease() As String
        Get
            Return _HelpURLRelease
        End Get
    End Property

    ''' <summary>
    ''' Resolves the help page for one tool command. Unknown IDs give an empty string, and IDs of
    ''' 100 or more are local tools whose help file sits under _LocalHelpPath. All other IDs go
    ''' through the web or file search of GetCommandHelpURL.
    ''' </summary>
    Friend Function GetHelpURL(addinTools As SEAddinTools, ToolID As Integer, Commandid As Short) As String
        Dim toolName As String
        Dim toolVersion As Version
        Dim StartHelpURL As String = ""
        Dim toolHelpURL As String  'full Help URL to the tool helpEntry page
        Dim toolCmdName As String = ""
        Dim toolHelpFile As String
        Dim isLocal As Boolean

        If addinTools.ContainsKey(ToolID) Then

            toolName = addinTools.Item(ToolID).SEToolInfo.ToolShortName
            toolHelpFile = addinTools.Item(ToolID).ToolHelpFile
            isLocal = ToolID >= 100
            toolVersion = New Version(addinTools.Item(ToolID).AsmVersionNumber)
            toolCmdName = ""
            ' A command page name is built only when the tool has more than one help context;
            ' otherwise the tool's main page is used. For example, context value 12 gives
            ' Function12, which is looked up as Functions/Function12.html.
            If addinTools.Item(ToolID).HelpContexts.Count > 1 Then
                toolCmdName = "Function" & addinTools.Item(ToolID).HelpContexts.Item(Commandid).ToString
            End If

            toolHelpURL = ""

            If isLocal Then
                toolHelpURL = GetLocalHelpURL(toolName, toolHelpFile)
            Else
                toolHelpURL = GetCommandHelpURL(toolName, ToolID, toolHelpFile, toolVersion.Build, toolCmdName, StartHelpURL)
                _logger.DebugFormat("Help for {0} Ver={1}, function={2} >>> {3}", toolName, toolVersion, toolCmdName, toolHelpURL)

            End If
            Return toolHelpURL
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Deprecated, only for legacy compatibility, CHM help no longer provided.
    ''' </summary>
    ''' <param name="helpPath">path to help files</param>
    ''' <param name="toolsVersion">version of setup tools</param>
    ''' <param name="cultureName">2 digit culture name</param>
    ''' <returns>full path to chm file, or empty string</returns>
    ''' <remarks></remarks>
    <Obsolete("Use PDF help files")>
    Friend Function GetReleaseNotesChmHelp(helpPath As String, toolsVersion As Version, cultureName As String) As String
        ' Keeps only the language before the first hyphen, so de-DE becomes de for the file name.
        If cultureName.Contains("-") Then
            cultureName = cultureName.Substring(0, cultureName.IndexOf("-"c))
        End If
        Dim FileName As String = FindLocalHelpFile(helpPath, RELEASE_HELP_NAME, toolsVersion, cultureName, "chm")

        ' FindLocalHelpFile returns only the file name, so it is joined with helpPath here.
        If FileName = "" Then Return ""
        Return IO.Path.Combine(helpPath, FileName)
    End Function

    ''' <summary>
    ''' get full path to releaseinfo PDF help file
    ''' </summary>
    ''' <param name="helpPath">path to help files</param>
    ''' <param name="toolsVersion">version of setup tools</param>
    ''' <param name="cultureName">2 digit culture name</param>
    ''' <returns>full path to pdf file, or empty string</returns>
    ''' <remarks></remarks>
    Friend Function GetReleaseNotesPDFHelp(helpPath As String, toolsVersion As Version, cultureName As String) As String
        ' Applies the same reduction as the CHM variant: de-DE becomes de.
        If cultureName.Contains("-") Then
            cultureName = cultureName.Substring(0, cultureName.IndexOf("-"c))
        End If

        Dim FileName As String = FindLocalHelpFile(helpPath, RELEASE_HELP_NAME, toolsVersion, cultureName, "pdf")

        If FileName = "" Then Return ""
        Return "file:///" + IO.Path.Combine(helpPath, FileName)
    End Function

    ''' <summary>
    ''' Logs the state left by the last SetupWebHelp; empty values mean the search found nothing.
    ''' </summary>
    Private Sub Report()
        _logger.Debug("Local Help: " & LocalHelpPath)
        _logger.Debug("Base Help Path             : " & BaseHelpPath)
        _logger.Debug("Release path pattern       : " & _HelpBaseURLPattern)
        _logger.Debug("Release Help URL           : " & HelpURLRelease)
        _logger.Debug("Tools Help URL             : " & _HelpURLToolsBase)
        _logger.Debug("Tools Help in Release loc. : " & _HelpURLToolsBaseFallback1)
        _logger.Debug("Tools Help in Release def. : " & _HelpURLToolsBaseFallback2)
    End Sub


    Friend Function GetLocalHelpURL(toolName As String, toolHelp As String) As String
        ' No help file configured means no local help. Otherwise the name is joined to
        ' _LocalHelpPath without checking that the file exists.
        If toolHelp = "" Then Return ""
        Return "file:" + IO.Path.Combine(_LocalHelpPath, toolHelp)
    End Function

    ''' <summary>
    ''' Rebuilds the help paths from scratch. The URL fields are cleared first, so a failed search
    ''' leaves empty values rather than those of an earlier run. The start patterns are then tried
    ''' in order, and the first one whose release folder is found fills the fields.
    ''' </summary>
    Friend Sub SetupWebHelp(currentCulture As String, defaultCulture As String, baseToolURL As String)
        _HelpURLRelease = ""
        _HelpURLReleaseDefault = ""
        _HelpURLToolsBase = ""
        _HelpURLToolsBaseFallback1 = ""
        _HelpURLToolsBaseFallback2 = ""
        Dim userOverridePath As String = ToolsPreferences.HelpURLUserOverride

        Dim StartURLPatterns As New List(Of String)
        ' A user override from ToolsPreferences replaces the base and drops the vartools/pbutools
        ' level. With base B the candidates are B/vartools/SETOOLS{0}, then
        ' B/pbutools/PBUSETOOLS{0}. With override U they are U/SETOOLS{0}, then U/PBUSETOOLS{0}.
        If String.IsNullOrEmpty(userOverridePath) Then
            _BaseHelpPath = baseToolURL
            For i As Integer = 0 To _URLSub1Paths.Count - 1
                StartURLPatterns.Add(String.Format("{0}/{1}/{2}", baseToolURL, _URLSub1Paths(i), _URLSub2PathPatterns(i)))
            Next
        Else
            _BaseHelpPath = userOverridePath
            For Each restPattern In _URLSub2PathPatterns
                StartURLPatterns.Add($"{userOverridePath}/{restPattern}")
            Next
        End If

        ' The major version comes from _SEVersion and the minor version from _setupVersion. On
        ' failure only an error is logged, and the URL fields stay empty.
        If Not SetupWebHelpPaths(currentCulture, defaultCulture, _SEVersion.Major, _setupVersion.Minor, StartURLPatterns) Then
            _logger.Error("No Help ULR found")

        End If

        Report()
    End Sub

    ''' <summary>
    ''' Returns the release info index page, trying the current minor-version release folder first
    ''' and then ReleaseInfo_0. StartURL receives the first candidate even when nothing is found and
    ''' an empty string is returned.
    ''' </summary>
    Friend Function GetReleaseHelpURL(ByRef StartURL As String) As String
        ' Lazy setup: the search runs when no pattern is known yet and a base URL exists. If it
        ' still finds nothing, the result is empty.
        If _HelpBaseURLPattern Is Nothing Then
            If Not String.IsNullOrEmpty(_BaseURL) Then
                SetupWebHelp(_CurrentCulture, _DefaultCulture, _BaseURL)
            End If
            If _HelpBaseURLPattern Is Nothing Then Return ""
        End If

        Dim ReleasePath As String
        Dim FSPathPrefix As String = "file:"
        Dim FSPathInwork = FSPathPrefix
        StartURL = ""
        If _HelpBaseURLPattern.ToLower.StartsWith(FSPathPrefix) Then
            If _HelpBaseURLPattern.ToLower.StartsWith("file:///") Then
                FSPathInwork &= "///"
            End If

            ReleasePath = _HelpURLRelease & "/index.html"
            StartURL = ReleasePath
            If IO.File.Exists(ReleasePath.Substring(FSPathInwork.Length)) Then Return ReleasePath
            ReleasePath = _HelpURLReleaseDefault & "/index.html"
            If IO.File.Exists(ReleasePath.Substring(FSPathInwork.Length)) Then Return ReleasePath
            ReleasePath = ""
        Else
            ' Web patterns are checked with an existence probe in the same order, current release
            ' first and then ReleaseInfo_0.
            ReleasePath = _HelpURLRelease & "/index.html"
            StartURL = ReleasePath
            If InternetHelper.URLExists(ReleasePath) Then Return ReleasePath
            ReleasePath = _HelpURLReleaseDefault & "/index.html"
            If InternetHelper.URLExists(ReleasePath) Then Return ReleasePath
            ReleasePath = ""
        End If

        Return ReleasePath

    End Function

    ''' <summary>
    ''' Finds the tool page through GetToolDirURL or GetToolWebURL. When a command name is given, it
    ''' returns the command page if that exists and the tool page otherwise.
    ''' </summary>
    Friend Function GetCommandHelpURL(ToolName As String, ToolNumber As Integer, ToolHelpFile As String, ToolVersion As Integer,
                              CommandName As String, ByRef StartURL As String) As String
        If _HelpBaseURLPattern Is Nothing Then

            If Not String.IsNullOrEmpty(_BaseURL) Then
                SetupWebHelp(_CurrentCulture, _DefaultCulture, _BaseURL)
            End If
            If _HelpBaseURLPattern Is Nothing Then Return ""
        End If

        Dim ToolHelpURL As String
        Dim FSPathPrefix As String = "file:"
        Dim FSPathInwork As String = FSPathPrefix
        ToolHelpURL = ""
        Dim InReleaseInfo As Boolean = False
        ' An explicit help file is returned as is, with no existence check. The lazy setup above
        ' has already run by this point.
        If Not String.IsNullOrEmpty(ToolHelpFile) Then
            Return ToolHelpFile
        End If
        If String.IsNullOrEmpty(_HelpBaseURLPattern) Then Return ""

        If _HelpBaseURLPattern.ToLower.StartsWith(FSPathPrefix) Then
            If _HelpBaseURLPattern.ToLower.StartsWith("file:///") Then
                FSPathInwork &= "///"
            End If
            ToolHelpURL = GetToolDirURL(ToolName, ToolNumber, ToolVersion, StartURL, InReleaseInfo)
            If ToolHelpURL = "" Then Return ToolHelpURL

            If CommandName = "" Then Return ToolHelpURL
            ' The release info fallback page has the form /07Foo.html and contains no index.html,
            ' so the command lookup is done only for tool folder pages. For example,
            ' .../Foo_250/de/index.html becomes .../Foo_250/de/Functions/Function12.html.
            If Not InReleaseInfo Then
                Dim CommandPath As String = ToolHelpURL.Replace("index.html", $"Functions/{CommandName}.html")
                If IO.File.Exists(CommandPath.Substring(FSPathInwork.Length)) Then Return CommandPath
            End If
        Else
            ToolHelpURL = GetToolWebURL(ToolName, ToolNumber, ToolVersion, StartURL, InReleaseInfo)
            If ToolHelpURL = "" Then Return ToolHelpURL

            If CommandName = "" Then Return ToolHelpURL
            'test if the command help exists
            If Not InReleaseInfo Then
                ' Same probe as the file branch, over the web; a missing command page falls back
                ' to the tool page.
                Dim CommandPath As String = ToolHelpURL.Replace("index.html", $"Functions/{CommandName}.html")
                If InternetHelper.URLExists(CommandPath) Then Return CommandPath
            End If

        End If
        Return ToolHelpURL

    End Function
    ''' <summary>
    ''' Base URL setup
    ''' </summary>
    ''' <param name="currentCulture"></param>
    ''' <param name="defaultCulture"></param>
    ''' <param name="toolVersion"></param>
    ''' <param name="toolMPVersion"></param>
    ''' <param name="startHelpURLPattern"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetupWebHelpPaths(currentCulture As String, defaultCulture As String, toolVersion As Integer, toolMPVersion As Integer, startHelpURLPattern As List(Of String)) As Boolean
        If startHelpURLPattern Is Nothing Then Return False

        Dim Success As Boolean = False

        ' Patterns are tried in list order and empty entries are skipped. Success holds the result
        ' of the last pattern tried, so the loop stops at the first hit and returns False when
        ' none matches.
        For Each StartURLPattern In startHelpURLPattern
            If String.IsNullOrEmpty(StartURLPattern) Then Continue For
            ' A case-insensitive file: prefix selects the directory search; anything else is
            ' probed as a web URL.
            If StartURLPattern.ToLower.StartsWith("file:") Then
                Success = GetLocalHTMLHelpPath(StartURLPattern, toolVersion, toolMPVersion, currentCulture, defaultCulture)
            Else
                Success = GetWebHTMLHelpPath(StartURLPattern, toolVersion, toolMPVersion, currentCulture, defaultCulture)
            End If
            If Success Then Exit For
        Next

        Return Success

    End Function
    ''' <summary>
    ''' search for highest version of release info
    ''' </summary>
    ''' <param name="URLPattern"></param>
    ''' <param name="toolsVersion">major version</param>
    ''' <param name="toolsMPVersion">minor version</param>
    ''' <param name="currentCulture"></param>
    ''' <param name="defaultCulture"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetWebHTMLHelpPath(URLPattern As String, toolsVersion As Integer, toolsMPVersion As Integer, currentCulture As String, defaultCulture As String) As Boolean
        ' Candidate URLs come back with two lists kept in step by index: the culture sub path and
        ' the minor version used in each candidate.
        Dim subPaths As List(Of String) = Nothing, minorDirNV As List(Of Integer) = Nothing

        Dim testURLPaths As List(Of String) = GetReleaseURLTestList(URLPattern, toolsVersion, toolsMPVersion, currentCulture, defaultCulture, subPaths, minorDirNV)

        For i As Integer = 0 To testURLPaths.Count - 1
            Dim testSubURL As String = testURLPaths.Item(i)
            _logger.Debug($"Try Help URL: {testSubURL}")
            ' A candidate counts only if its index.html answers. The first hit fixes all URL
            ' fields and ends the search.
            If InternetHelper.URLExists(testSubURL + "/index.html") Then
                _HelpBaseURLPattern = URLPattern
                ' Example: pattern B/vartools/SETOOLS{0}, major 5, minor 3, and a hit at index 1
                ' with culture de-DE. Release is B/vartools/SETOOLS5/de-DE/ReleaseInfo_3, default
                ' is .../ReleaseInfo_0, and tools base is B/vartools/SETOOLS/de-DE. Fallback 1 is
                ' B/vartools/SETOOLS5/de-DE, and fallback 2 is the release URL plus /Tools.
                Dim releaseInfoSubPath As String = String.Format(_ReleaseSubPathPattern, minorDirNV.Item(i))
                Dim releaseInfoDefaultSubPath As String = String.Format(_ReleaseSubPathPattern, 0)

                'full path past URL root
                _HelpURLRelease = $"{String.Format(_HelpBaseURLPattern, toolsVersion)}{subPaths.Item(i)}/{releaseInfoSubPath}"
                ' For hits at index 3 to 5 the minor value is 0, so release and default release
                ' are the same URL.
                _HelpURLReleaseDefault = $"{String.Format(_HelpBaseURLPattern, toolsVersion)}{subPaths.Item(i)}/{releaseInfoDefaultSubPath}"

                'set tools root path from URL root
                _HelpURLToolsBase = String.Format(_HelpBaseURLPattern, "") & subPaths.Item(i)

                'full path past URL root to well know releaseInfo directory in this Tools release
                _HelpURLToolsBaseFallback1 = $"{String.Format(_HelpBaseURLPattern, toolsVersion)}{subPaths.Item(i)}"
                _HelpURLToolsBaseFallback2 = _HelpURLRelease & "/Tools"
                Return True
            End If

        Next
        Return False
    End Function

    ''' <summary>
    ''' Builds six candidates: the minor-version folder without culture, under the current culture
    ''' and under the default culture, then the same three for ReleaseInfo_0. usedSubURL and usedMP
    ''' get one entry per candidate in the same order, and the caller indexes them by that order.
    ''' Full culture names are used here, unlike the two-letter code in tool paths.
    ''' </summary>
    Private Function GetReleaseURLTestList(startURLPattern As String, mainVersion As Integer, mpVersion As Integer, currentCulture As String, defaultCulture As String, ByRef usedSubURL As List(Of String), ByRef usedMP As List(Of Integer)) As List(Of String)
        Dim allUrls As New List(Of String)
        usedSubURL = New List(Of String)
        usedMP = New List(Of Integer)
        ' Example: pattern P{0}, main 5, minor 3, cultures de-DE and en-US give P5/ReleaseInfo_3,
        ' P5/de-DE/ReleaseInfo_3 and P5/en-US/ReleaseInfo_3, then the same three with
        ' ReleaseInfo_0. With minor 0 the second three repeat the first.
        Dim startSubPath As String = String.Format(startURLPattern, mainVersion)
        Dim mpSubPath As String = String.Format(_ReleaseSubPathPattern, mpVersion)
        Dim mpDefaultSubPath = String.Format(_ReleaseSubPathPattern, 0)

        usedMP.Add(mpVersion) : usedMP.Add(mpVersion) : usedMP.Add(mpVersion)
        usedSubURL.Add("") : usedSubURL.Add("/" & currentCulture) : usedSubURL.Add("/" & defaultCulture)
        allUrls.Add($"{startSubPath}/{mpSubPath}")
        allUrls.Add($"{startSubPath}/{currentCulture}/{mpSubPath}")
        allUrls.Add($"{startSubPath}/{defaultCulture}/{mpSubPath}")


        usedMP.Add(0) : usedMP.Add(0) : usedMP.Add(0)
        usedSubURL.Add("") : usedSubURL.Add("/" & currentCulture) : usedSubURL.Add("/" & defaultCulture)
        allUrls.Add($"{startSubPath}/{mpDefaultSubPath}")
        allUrls.Add($"{startSubPath}/{currentCulture}/{mpDefaultSubPath}")
        allUrls.Add($"{startSubPath}/{defaultCulture}/{mpDefaultSubPath}")

        Return allUrls
    End Function

    ''' <summary>
    ''' Probes four tool pages in order and returns the first that exists. Example for Foo, version
    ''' 250, culture de, number 7: tools base /Foo_250/de/index.html, tools base
    ''' /Foo_250/index.html, fallback 1 /Foo/index.html, then fallback 2 /07Foo.html.
    ''' </summary>
    Private Function GetToolWebURL(ToolName As String, ToolNumber As Integer, ToolVersion As Integer, ByRef StartURL As String, ByRef InReleaseInfo As Boolean) As String
        InReleaseInfo = False
        Dim ToolHelpPath As String = String.Format(_ToolSubPathLocalPattern, ToolName, ToolVersion, _CultureShort)
        Dim ToolHelpURL As String = _HelpURLToolsBase & ToolHelpPath
        ' StartURL is set to the culture-specific page before any probe, so the caller gets it
        ' even when nothing exists.
        StartURL = ToolHelpURL
        If InternetHelper.URLExists(ToolHelpURL) Then Return ToolHelpURL
        ToolHelpPath = String.Format(_ToolSubPathDefaultPattern, ToolName, ToolVersion)
        ToolHelpURL = _HelpURLToolsBase & ToolHelpPath
        If InternetHelper.URLExists(ToolHelpURL) Then Return ToolHelpURL
        ToolHelpURL = _HelpURLToolsBaseFallback1 & "/" & ToolName & "/index.html"
        If InternetHelper.URLExists(ToolHelpURL) Then Return ToolHelpURL
        ' Set before the last probe, so it is also True when that probe fails and an empty string
        ' is returned. Callers return early on empty.
        InReleaseInfo = True
        ToolHelpURL = _HelpURLToolsBaseFallback2 & String.Format(_ToolReleaseSubPathPattern, ToolNumber, ToolName)
        If InternetHelper.URLExists(ToolHelpURL) Then Return ToolHelpURL
        Return ""
    End Function
    ''' <summary>
    ''' search for highest version of release info
    ''' </summary>
    ''' <param name="URLPattern"></param>
    ''' <param name="toolsVersion">major version</param>
    ''' <param name="toolsMPVersion">minor version</param>
    ''' <param name="currentCulture"></param>
    ''' <param name="defaultCulture"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetLocalHTMLHelpPath(URLPattern As String, toolsVersion As Integer, toolsMPVersion As Integer, currentCulture As String, defaultCulture As String) As Boolean
        Dim subPaths As List(Of String) = Nothing, minorDirNV As List(Of Integer) = Nothing

        Dim testURLPaths As List(Of String) = GetReleaseDirTestList(URLPattern, toolsVersion, toolsMPVersion, currentCulture, defaultCulture, subPaths, minorDirNV)

        For i As Integer = 0 To testURLPaths.Count - 1
            Dim testSubURL As String = testURLPaths.Item(i)
            _logger.Debug($"Try Help URL: {testSubURL}")
            If IO.Directory.Exists(testSubURL) Then
                _HelpBaseURLPattern = URLPattern.Replace("\"c, "/"c)
                Dim releaseInfoSubPath As String = String.Format(_ReleaseSubPathPattern, minorDirNV.Item(i))
                Dim releaseInfoDefaultSubPath As String = String.Format(_ReleaseSubPathPattern, 0)

                ' usedSubURL holds backslash sub paths such as \de-DE; they become /de-DE here.
                Dim subSubPath As String = subPaths.Item(i).Replace("\"c, "/"c)

                'full path past URL root
                _HelpURLRelease = $"{String.Format(_HelpBaseURLPattern, toolsVersion)}{subSubPath}/{releaseInfoSubPath}"
                _HelpURLReleaseDefault = $"{String.Format(_HelpBaseURLPattern, toolsVersion)}{subSubPath}/{releaseInfoDefaultSubPath}"

                'set tools root path from URL root
                _HelpURLToolsBase = String.Format(_HelpBaseURLPattern, "") & subSubPath

                'full path past URL root to well know releaseInfo directory in this Tools release
                _HelpURLToolsBaseFallback1 = $"{String.Format(_HelpBaseURLPattern, toolsVersion)}{subSubPath}"
                _HelpURLToolsBaseFallback2 = _HelpURLRelease & "/Tools"
                Return True
            End If

        Next
        Return False
    End Function

    ''' <summary>
    ''' Directory form of GetReleaseURLTestList, with the same six-candidate order and parallel
    ''' lists but producing plain file system paths with backslashes.
    ''' </summary>
    Private Function GetReleaseDirTestList(startURLPattern As String, mainVersion As Integer, mpVersion As Integer, currentCulture As String, defaultCulture As String, ByRef usedSubURL As List(Of String), ByRef usedMP As List(Of Integer)) As List(Of String)
        Dim allDirs As New List(Of String)
        usedSubURL = New List(Of String)
        usedMP = New List(Of Integer)
        Dim startSubPath As String = String.Format(startURLPattern, mainVersion)
        If startSubPath.ToLower.StartsWith("file:///") Then
            startSubPath = startSubPath.Substring("file:///".Length)
        ElseIf startSubPath.ToLower.StartsWith("file:") Then
            startSubPath = startSubPath.Substring("file:".Length)
        End If
        startSubPath = startSubPath.Replace("/"c, "\"c)

        Dim mpSubPath As String = String.Format(_ReleaseSubPathPattern, mpVersion)
        usedMP.Add(mpVersion) : usedMP.Add(mpVersion) : usedMP.Add(mpVersion)
        usedSubURL.Add("") : usedSubURL.Add("\" & currentCulture) : usedSubURL.Add("\" & defaultCulture)
        allDirs.Add($"{startSubPath}\{mpSubPath}")
        allDirs.Add($"{startSubPath}\{currentCulture}\{mpSubPath}")
        allDirs.Add($"{startSubPath}\{defaultCulture}\{mpSubPath}")


        Dim mpDefaultSubPath = String.Format(_ReleaseSubPathPattern, 0)
        usedMP.Add(0) : usedMP.Add(0) : usedMP.Add(0)
        usedSubURL.Add("") : usedSubURL.Add("\" & currentCulture) : usedSubURL.Add("\" & defaultCulture)
        allDirs.Add($"{startSubPath}\{mpDefaultSubPath}")
        allDirs.Add($"{startSubPath}\{currentCulture}\{mpDefaultSubPath}")
        allDirs.Add($"{startSubPath}\{defaultCulture}\{mpDefaultSubPath}")
        Return allDirs
    End Function

    ''' <summary>
    ''' Disk version of GetToolWebURL, with the same four candidates, order and InReleaseInfo rule.
    ''' Each URL becomes a path by cutting a prefix whose length comes from _HelpBaseURLPattern, so
    ''' the method relies on that pattern starting with file:, as it does in its caller's branch.
    ''' </summary>
    Private Function GetToolDirURL(ToolName As String, ToolNumber As Integer, ToolVersion As Integer, ByRef StartURL As String, ByRef InReleaseInfo As Boolean) As String
        InReleaseInfo = False
        Dim ToolHelpPath As String = String.Format(_ToolSubPathLocalPattern, ToolName, ToolVersion, _CultureShort)
        Dim ToolHelpURL As String = _HelpURLToolsBase & ToolHelpPath
        Dim FSPathPrefix As String = "file:"
        Dim FSPathInwork As String = FSPathPrefix
        StartURL = ToolHelpURL
        If _HelpBaseURLPattern.ToLower.StartsWith(FSPathPrefix & "///") Then
            FSPathInwork &= "///"
        End If
        If IO.File.Exists(ToolHelpURL.Substring(FSPathInwork.Length)) Then Return ToolHelpURL
        ToolHelpPath = String.Format(_ToolSubPathDefaultPattern, ToolName, ToolVersion)
        ToolHelpURL = _HelpURLToolsBase & ToolHelpPath
        If IO.File.Exists(ToolHelpURL.Substring(FSPathInwork.Length)) Then Return ToolHelpURL
        ToolHelpURL = _HelpURLToolsBaseFallback1 & "/" & ToolName & "/index.html"
        If IO.File.Exists(ToolHelpURL.Substring(FSPathInwork.Length)) Then Return ToolHelpURL
        InReleaseInfo = True
        ToolHelpURL = _HelpURLToolsBaseFallback2 & String.Format(_ToolReleaseSubPathPattern, ToolNumber, ToolName)
        If IO.File.Exists(ToolHelpURL.Substring(FSPathInwork.Length)) Then Return ToolHelpURL

        Return ""
    End Function

    ''' <summary>
    ''' Returns the first existing name, not a full path. It tries the exact minor with culture, the
    ''' exact minor without culture, then minor 0 with and without culture. Example for ReleaseInfo,
    ''' 5.3, de, pdf: ReleaseInfo5.3_de.pdf, ReleaseInfo5.3.pdf, ReleaseInfo5.0_de.pdf,
    ''' ReleaseInfo5.0.pdf.
    ''' </summary>
    Private Function FindLocalHelpFile(helpPath As String, helpFileNameStart As String, toolsVersion As Version, cultureName As String, fileExtension As String) As String
        Dim ReleaseNotesChmName As String =
                $"{helpFileNameStart}{toolsVersion.Major}.{toolsVersion.Minor}_{cultureName}.{fileExtension}"
        If IO.File.Exists(IO.Path.Combine(helpPath, ReleaseNotesChmName)) Then Return ReleaseNotesChmName
        ReleaseNotesChmName =
            $"{helpFileNameStart}{toolsVersion.Major}.{toolsVersion.Minor}.{fileExtension}"

        If IO.File.Exists(IO.Path.Combine(helpPath, ReleaseNotesChmName)) Then Return ReleaseNotesChmName
        ReleaseNotesChmName =
                $"{helpFileNameStart}{toolsVersion.Major}.0_{cultureName}.{fileExtension}"
        If IO.File.Exists(IO.Path.Combine(helpPath, ReleaseNotesChmName)) Then Return ReleaseNotesChmName
        ReleaseNotesChmName =
            $"{helpFileNameStart}{toolsVersion.Major}.0.{fileExtension}"
        If IO.File.Exists(IO.Path.Combine(helpPath, ReleaseNotesChmName)) Then Return ReleaseNotesChmName
        Return ""
    End Function

End Class

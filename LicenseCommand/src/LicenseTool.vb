' Parses command-line switches, finds the installed add-in tools, and then either lists the
' licenses held in the registry or reads a license file and writes it to the registry, optionally
' switching tools off. Main drives the flow: it parses the arguments, applies the global
' preference path, loads and initializes the tools with a registry-backed provider, and then
' dispatches to QueryLicenses or ReadLicenses. ReadLicenses builds a second provider that pairs a
' file reader with a registry writer, then calls StoreNewLicenses, UpdateEnables and WriteSummary
' in that order. The switch fields are module state set by the parser callbacks, so they hold
' their values only after Parse has run. The outcome is reported through Environment.ExitCode as
' an EExitCode value.
Imports LicenseCommand.Common

''' <summary>
''' read the SolidEdge Tools License files and store in the registry
''' </summary>
''' <remarks></remarks>
Module LicenseTool

    ''' <summary>
    ''' the Command Argument Switches
    ''' </summary>
    Private showHelp As Boolean
    ''' <summary>
    ''' Set by -q; in the dispatch at the end of Main it wins over -f, so a run with both only lists
    ''' licenses.
    ''' </summary>
    Private query As Boolean
    ''' <summary>
    ''' Set by -v; passed down as doVerbose to add version lines and the per-tool and per-license
    ''' tables.
    ''' </summary>
    Private verbose As Boolean

    ''' <summary>
    ''' Empty means -g was not given; Main compares against "" rather than Nothing, so this default
    ''' must stay an empty string.
    ''' </summary>
    Private globalPath As String = ""
    ''' <summary>
    ''' Stays Nothing until -f supplies a value; Main and ReadLicenses both read this field directly
    ''' instead of taking it as a parameter.
    ''' </summary>
    Private LicenseFile As String
    ''' <summary>
    ''' Colon-separated tool numbers or short names from -o; Nothing when the switch is absent,
    ''' which makes UpdateEnables change nothing.
    ''' </summary>
    Private SwitchOff As String

    ''' <summary>
    ''' Error codes
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum EExitCode
        ''' <summary>
        ''' These values become the process exit code, written either at AppExit or directly before
        ''' an early Exit Sub.
        ''' </summary>
        Success = 0
        InvalidArgument = 1
        MissingArgument = 2
        InvalidLicenseFile = 3
        InvalidLicense = 4
        InsufficientAccessRights = 5
        LicenseExpired = 6
        InvalidGlobalPath = 7
        NoSolidEdge = 8
        NoSETools = 9
        SEToolsLoadError = 10
        UnkownError = 20
    End Enum
    ''' <summary>
    ''' Runs the whole command; every path ends by setting Environment.ExitCode, either at AppExit
    ''' or just before an early Exit Sub that skips that label.
    ''' </summary>
    Public Sub Main()

        Dim myAppCulture As System.Globalization.CultureInfo _
            = System.Globalization.CultureInfo.CurrentUICulture
        Dim primaryLanguage As String = myAppCulture.Name
        Dim valretiaNLS As VALRETIA.Framework.Text.NLS

        ' The parser is titled from the assembly info; that title also appears in the help text
        ' printed on errors.
        Dim myParser = New CommandParser(My.Application.Info.Title)
        Dim ExitCode As EExitCode = EExitCode.Success
        Dim installedTools As SEAddinTools = Nothing

        ' Each callback only stores a value in a module field, so no action happens until Parse
        ' has run and the checks below read those fields.
        myParser.Argument("f", "filename", "License File Name", "Path to license file", CommandParser.FLAG_VALUE,
                          Sub(p, v) LicenseFile = v)
        myParser.Argument("q", "query", "Query existing licenses", Sub(p, v) query = True)
        myParser.Argument("o", "off", "Switch off tools, format <x>[:<y>:...] (x, y are tool numbers or tool short names)",
                         "switch off tool", CommandParser.FLAG_VALUE,
                         Sub(p, v) SwitchOff = v)
        myParser.Argument("g", "global", "Path to global preference files", "global preferences path", CommandParser.FLAG_VALUE,
                          Sub(p, v) globalPath = v)
        myParser.Argument("v", "Verbose", "Verbose output", Sub(p, v) verbose = True)
        myParser.Argument("?", "help", "Shows the help screen.", 4,
                          Sub(p, v) showHelp = True)

        ' Parse runs the registered callbacks and collects unknown and missing options for the
        ' checks that follow.
        myParser.Parse()
        ' Any unrecognized switch prints the help and skips all work, ending with InvalidArgument.
        If myParser.UnknownCommands.Count > 0 Then
            For Each t In myParser.UnknownCommands
                Console.WriteLine("Invalid command: " + t)
            Next
            Console.WriteLine(myParser.GetHelp())
            ExitCode = EExitCode.InvalidArgument
            GoTo AppExit
        ElseIf myParser.MissingRequiredCommands.Count > 0 And showHelp = False Then
            For Each miss In myParser.MissingRequiredCommands()
                Console.WriteLine("ERROR: Missing argument: " + miss)
            Next
            Console.WriteLine(myParser.GetHelp())
            ExitCode = EExitCode.InvalidArgument
            GoTo AppExit
        ElseIf showHelp = False Then
            ' Reached only for a normal run; the help-only branch prints the header itself further
            ' down.
            Console.WriteLine(GetHeaderMessage(verbose))

            ' get the path to the Solid Edge Tools
            Dim myAddinPath As String = My.Application.Info.DirectoryPath
            ' load the tools
            Dim myToolsPath As String = myAddinPath & "\Tools"
            ' Records that -g was applied, so a run with only -g counts as success even without -q
            ' or -f.
            Dim GlobalPathChanged As Boolean = False

            ' get the Solid Edge Tools, set the correct Language and the right Registry path
            installedTools = New SEAddinTools(myToolsPath, False)
            ' A main version of zero or less means no host installation was detected; Exit Sub
            ' skips AppExit, so the exit code is set directly here.
            If installedTools.SEMainVersion <= 0 Then
                Console.WriteLine("Install Solid Edge first")
                Environment.ExitCode = EExitCode.NoSolidEdge
                Exit Sub
            End If
            ' The global path is applied before any license work, so it is saved even if the
            ' license step later fails.
            If Not globalPath = "" Then
                If System.IO.Directory.Exists(globalPath) Then
                    ' write global path into file
                    ' And add path to registry
                    If Not installedTools.GlobalPathInfos.SaveGlobalPath(globalPath, myToolsPath) Then
                        ' A failed save is reported as InsufficientAccessRights and ends the run
                        ' before any license is touched.
                        Console.WriteLine("Could not save global preference path to registry")
                        Environment.ExitCode = EExitCode.InsufficientAccessRights
                        Exit Sub
                    Else
                        Console.WriteLine("Global preference path set to:  " & globalPath)
                        GlobalPathChanged = True
                    End If
                Else
                    ' A path that does not exist as a directory ends the run with
                    ' InvalidGlobalPath and nothing saved.
                    Console.WriteLine("Global preference path not found!!  " & globalPath)
                    Environment.ExitCode = EExitCode.InvalidGlobalPath
                    Exit Sub
                End If
            End If
            ' Requires -q or -f. For example, "-g X" alone exits with code 0 after saving the
            ' path, while no switches at all give MissingArgument.
            If Not query And LicenseFile Is Nothing Then
                ' Change in path is no error
                If GlobalPathChanged Then
                    Exit Sub
                End If
                Console.WriteLine("Use argument -q or -f")
                Console.WriteLine(myParser.GetHelp())
                Environment.ExitCode = EExitCode.MissingArgument
                Exit Sub
            End If

            ' Add license provider
            ' there is a check for existence inside load SE tool with this provider
            If installedTools.ToolPath = "" Then
                ' NoSETools is stored but the run still reaches the dispatch; with -f,
                ' ReadLicenses overwrites it, and with -q it remains the exit code.
                Console.WriteLine("No SE Tools found in " & myToolsPath)
                ExitCode = EExitCode.NoSETools
            Else
                ' The language object is built from the assembly name and the Languages folder
                ' beside the executable, using the culture the tools detected, and is handed to
                ' IntializeTools.
                valretiaNLS = New VALRETIA.Framework.Text.NLS
                valretiaNLS.AppName = My.Application.Info.AssemblyName
                valretiaNLS.LangFilePath = myAddinPath & "\Languages"

                valretiaNLS.Language = installedTools.CultureInfos.Culture

                Dim licenseProvider As ToolLicenseProvider

                ' Reads licenses already stored in the registry and has no writer; the requested
                ' version is the host main version with minor 0.
                licenseProvider = New ToolLicenseProvider(New LicenseRegistryReader(installedTools.SEVersion), Nothing,
                    New Version(installedTools.SEMainVersion, 0))

                ' See if we could load the tools
                installedTools.LoadSETools()
                ' The tools are loaded first, then given this registry provider, then initialized
                ' with the language object, in that order.
                installedTools.AssignToolLicenses(licenseProvider)

                installedTools.IntializeTools(Nothing, Nothing, False, valretiaNLS)

                ' Any load error from any tool stops the run before licenses are listed or stored,
                ' giving SEToolsLoadError.
                If installedTools.ToolErrors <> "" Then    ' some tools do not load
                    ' 30.11.18, if still any tool does not load or misses a license, then we won't switch on any Tool
                    Console.WriteLine("Errors while loading SE Tools" & vbCrLf &
                                       installedTools.ToolErrors)
                    Environment.ExitCode = EExitCode.SEToolsLoadError
                    Exit Sub
                End If
            End If

            ' Dispatch order: query first, then a missing file, then a nonexistent file, and only
            ' then the actual license import.
            If query Then
                Console.WriteLine("Query Licenses" & IIf(verbose, " (verbose)", ""))
                QueryLicenses(installedTools, verbose)
            ElseIf LicenseFile Is Nothing Then
                ' change path only
                If GlobalPathChanged Then
                    ' Leaves Environment.ExitCode untouched, so the process ends with its default
                    ' of 0.
                    Exit Sub
                End If
                Console.WriteLine(myParser.GetHelp())
                ' Reached only when -q and -f are both absent and no global path was changed; the
                ' earlier check normally exits first.
                ExitCode = EExitCode.InvalidLicenseFile
            ElseIf Not System.IO.File.Exists(LicenseFile) Then
                ' Existence is checked here and again in ReadLicenses; both report
                ' InvalidLicenseFile.
                Console.WriteLine(String.Format("License file not found: {0}", LicenseFile))
                ExitCode = EExitCode.InvalidLicenseFile
            Else
                Console.WriteLine("Set SE Tools Licenses" & IIf(verbose, " (verbose)", ""))
                Console.WriteLine("LicenseFile = " & LicenseFile.ToString())
                ' Whatever ReadLicenses returns becomes the process exit code at AppExit.
                ExitCode = ReadLicenses(installedTools, verbose)
            End If

        Else
            ' Help branch: prints the header and the usage text, and the exit code stays Success.
            Console.Write(GetHeaderMessage(verbose))
            Console.WriteLine(myParser.GetHelp())
        End If

' Target of the GoTo jumps and the end of the normal flow; writes the locally collected code.
AppExit:

        Environment.ExitCode = ExitCode

    End Sub


    Private Function GetHeaderMessage(doVerbose As Boolean) As String
        ' Compute the version string.
        Dim versionString = ""

        ' If we have been asked for a verbose output, then also show the
        ' application version.
        Dim appName As String = System.AppDomain.CurrentDomain.FriendlyName.ToLower()
        If doVerbose Then
            versionString = String.Format(" (V{0})", My.Application.Info.Version)
        End If
        ' The message.
        If Not [String].IsNullOrEmpty(My.Application.Info.Title) Then
            ' When the title is empty, the format below drops the " - " separator and keeps only
            ' the name and optional version.
            Return String.Format("{0} - {1}{2}", appName, My.Application.Info.Title, versionString)
        Else
            Return String.Format("{0}{1}", appName, versionString)
        End If
    End Function
    ''' <summary>
    ''' read license from file and store to registry
    ''' </summary>
    ''' <param name="installedTools"></param>
    ''' <param name="doVerbose"></param>
    ''' <returns></returns>
    Private Function ReadLicenses(ByVal installedTools As SEAddinTools, ByVal doVerbose As Boolean) As EExitCode
        ' Returns InvalidLicenseFile without creating any provider when the file does not exist.
        If Not System.IO.File.Exists(LicenseFile) Then
            Console.WriteLine("File Not found:  " & LicenseFile)
            Return EExitCode.InvalidLicenseFile
        End If

        Try
            ' Without a detected host version nothing is read and the result is Success.
            If installedTools.SEMainVersion <= 0 Then
                Return EExitCode.Success
            Else

                Dim licenseProvider As ToolLicenseProvider

                ' Pairs a reader for the license file with a registry writer; unlike Main, the
                ' requested version here is the full host version.
                licenseProvider = New ToolLicenseProvider(New LicenseFileReader(LicenseFile, installedTools.SEVersion),
                    New LicenseRegistryWriter(installedTools.SEVersion), installedTools.SEVersion)
                ' it looks as if something goes completely wrong, if we have an error here
                If licenseProvider.LicenseSource.LicenseCount <= 0 Then
                    ' A count of zero or less means the file produced no licenses; the version
                    ' test below tells an outdated license apart from an unreadable file. For
                    ' example, license major 10 on host 11 prints the version message.
                    Console.WriteLine("Wrong license file:")
                    ' exception: at least license for version 16???
                    If licenseProvider.LicenseSource.LicenseProductVersion.Major < installedTools.SEMainVersion Then
                        Console.WriteLine(String.Format("Invalid Solid Edge Version ({0}), License only valid up to version: {1} ",
                            installedTools.SEMainVersion.ToString(), licenseProvider.LicenseSource.LicenseProductVersion.Major.ToString()))
                    Else
                        Console.WriteLine("This is no valid license file: " & LicenseFile)
                    End If
                    ' Both cases return InvalidLicense before anything is written.
                    Return EExitCode.InvalidLicense
                End If
                ' When the source reports no valid licenses, nothing is written and the function
                ' reaches End Function, which yields the enum default Success.
                If licenseProvider.LicenseSource.HasValidLicenses Then

                    ' This reads only if the current license in the file and old license in the registry are 
                    ' different. With date time now. ???
                    If StoreNewLicenses(licenseProvider, installedTools, doVerbose) Then

                        ' LicTableHeader prints the column headings and returns the format string
                        ' that LicenseLineString fills for each row.
                        If doVerbose Then
                            Dim lineFormat As String = LicTableHeader()

                            ' Check if all licenses are valid and readable
                            For i As Integer = 0 To licenseProvider.LicenseSource.LicenseInfos.Count - 1
                                ' Entries that are Nothing are skipped, so row numbers can show
                                ' gaps.
                                If licenseProvider.LicenseSource.LicenseInfos(i) IsNot Nothing Then
                                    Console.WriteLine(LicenseLineString(lineFormat, i, licenseProvider.LicenseSource, installedTools))
                                End If
                            Next
                        End If

                        ' update registry for enabled/disables tools here, no other place
                        ' because we have no tool enable information in our license file
                        UpdateEnables(SwitchOff, installedTools, doVerbose)

                        ' Runs after UpdateEnables, so the summary already shows the tools
                        ' switched off with -o.
                        WriteSummary(installedTools)

                        Console.WriteLine("Licenses stored")
                    Else
                        ' A False from StoreNewLicenses, for any reason, is reported as missing
                        ' administrator rights.
                        Console.WriteLine("Need to be administrator to store licenses")
                        Return EExitCode.InsufficientAccessRights
                    End If
                    ' exit code if license not valid anymore
                    If licenseProvider.LicenseSource.GetDaysToLicenseEnd(Date.Today) <= 0 Then
                        ' Checked only after storing, so an expired license is still written but
                        ' the run returns LicenseExpired.
                        Return EExitCode.LicenseExpired
                    End If

                End If

            End If

        Catch ex As Exception
            ' Any exception during reading or storing ends with UnkownError and this message.
            Console.WriteLine("File not found:  " & LicenseFile)
            Return EExitCode.UnkownError
        End Try
    End Function
    ''' <summary>
    ''' Output file of all license keys and tools
    ''' </summary>
    ''' <param name="myTools"></param>
    ''' <param name="doVerbose"></param>
    ''' <remarks></remarks>
    Private Sub QueryLicenses(ByVal myTools As SEAddinTools, ByVal doVerbose As Boolean)

        ' With no tools object nothing is printed at all.
        If Not myTools Is Nothing Then

            ' print true SE Version here
            Console.WriteLine(VersionMessage(myTools))

            ' The version line above is printed first, so it appears even when no installation is
            ' found.
            If myTools.SEMainVersion <= 0 Then
                Console.WriteLine("No Solid Edge installation found.")
                Exit Sub
            End If

            Dim licSource As ToolLicenseProvider
            ' A new registry-only provider, separate from the one Main assigned to the tools; it
            ' shows what is currently stored.
            licSource = New ToolLicenseProvider(New LicenseRegistryReader(myTools.SEVersion),
                                        Nothing, New Version(myTools.SEMainVersion, 0))

            ' Tool load errors stop the listing after the version line.
            If myTools.ToolErrors <> "" Then
                Console.WriteLine(String.Format("Error: {0}", myTools.ToolErrors))
                Exit Sub
            End If
            If doVerbose Then
                Console.WriteLine("Language:    " & myTools.CultureInfos.CultureResult)
            End If

            ' For a network path the saved path is shown; when it is offline, the hours offline
            ' and the local fallback path in use are shown too.
            If myTools.GlobalPathInfos.PathIsOnNetwork Then
                If myTools.GlobalPathInfos.PathIsOffline Then
                    Console.WriteLine(String.Format("Global Path (network): ""{0}"" ", myTools.GlobalPathInfos.SavedPreferencesPath))
                    Console.WriteLine(String.Format("Offline since {0} hour(s)", myTools.GlobalPathInfos.OfflineHours))
                    Console.WriteLine(String.Format("Use offline files in  ""{0}""", myTools.GlobalPathInfos.PreferencesPath))
                Else
                    Console.WriteLine(String.Format("Global Path (network): ""{0}""", myTools.GlobalPathInfos.SavedPreferencesPath))
                End If
            Else
                Console.WriteLine(String.Format("Global Path: ""{0}""", myTools.GlobalPathInfos.SavedPreferencesPath))
                ' For a local path, a saved path that is missing is reported along with the path
                ' used instead.
                If Not myTools.GlobalPathInfos.PathExists Then
                    Console.WriteLine(String.Format("Saved global path not found, use  ""{0}"".", myTools.GlobalPathInfos.PreferencesPath))
                End If
            End If

            Console.WriteLine("Found " & myTools.Count.ToString() & " SE Tools")

            If licSource Is Nothing Then
                Console.WriteLine("No licenses installed")
                Exit Sub
            ElseIf licSource.LicenseSource.LicenseInfos.Count = 0 Then
                ' An empty license list in the registry stops the listing after the tool count.
                Console.WriteLine("No licenses installed")
                Exit Sub
            Else
                Console.WriteLine("Licenses for SE Tools:")
                ' The verbose flag adds the requested and license versions to the summary.
                Console.WriteLine(LicenseHeaderString(licSource, doVerbose))
                Console.WriteLine()
                If doVerbose Then
                    Console.WriteLine("Tools in " & myTools.ToolPath)
                    Console.WriteLine("  Column E: o = tool is switched on, x = tools is switched off")
                    Console.WriteLine()
                    ' ToolTableHeader prints the headings and returns the format used for every
                    ' tool row below.
                    Dim toolFormat As String = ToolTableHeader
                    For Each thisTool As SEAddinToolInfo In myTools.Tools
                        ' Column E holds "o" for an enabled tool and "x" for a disabled one; the
                        ' other columns follow the header order.
                        Console.WriteLine(toolFormat, thisTool.SEToolInfo.ToolIndex, IIf(thisTool.Enabled, "o", "x"),
                            thisTool.SEToolInfo.ToolShortName, thisTool.SEToolInfo.ToolName,
                            thisTool.SEToolInfo.ToolSEVersion, thisTool.FileVersion, thisTool.AsmName)
                    Next
                    Console.WriteLine()
                End If

                ' Registry licenses are printed with the same table layout used after an import.
                Dim lineFormat As String = LicTableHeader()

                For i As Integer = 0 To licSource.LicenseSource.LicenseInfos.Count - 1
                    ' Skips Nothing entries; entries with an empty short name come back as "" and
                    ' print as blank lines.
                    If licSource.LicenseSource.LicenseInfos(i) IsNot Nothing Then
                        Console.WriteLine(LicenseLineString(lineFormat, i, licSource.LicenseSource, myTools))
                    End If
                Next

            End If
        End If

    End Sub
    ''' <summary>
    ''' format a table head for license key, returns the format line
    ''' </summary>
    ''' <returns></returns>
    Private Function LicTableHeader() As String
        ' prepare license info
        Dim licFormat = "|{0,3}|{1,-15}|{2,-6}|{3,-30}|{4,-4}|{5,-8}|"
        ' Widths in the format pad each cell; a negative width left-aligns, so {1,-15} pads a tool
        ' short name on the right to 15 characters.
        Console.WriteLine(licFormat, "#", "Tool", "Enable", "Name", "V.", "License")
        ' The dash runs match each column width so the separator line lines up with the cells.
        Console.WriteLine(licFormat, New String("-"c, 3), New String("-"c, 15), New String("-"c, 6), New String("-"c, 30), New String("-"c, 4), New String("-"c, 8))
        ' Returned so that row output uses exactly the same column widths as the header.
        Return licFormat
    End Function
    Private Function ToolTableHeader() As String
        ' prepare license info
        Dim lineFormat = "|{0,3}|{1,1}|{2,-15}|{3,-30}|{4,10}|{5,-15}|{6,-24}|"
        ' Seven columns: index, enable flag, short name, description, host version, file version
        ' and assembly name.
        Console.WriteLine(lineFormat, "#", "E", "Tool", "Description", "SE Vers.", "File Version", "Tool file")
        Console.WriteLine(lineFormat, New String("-"c, 3), New String("-"c, 1), New String("-"c, 15), New String("-"c, 30), New String("-"c, 10), New String("-"c, 15), New String("-"c, 24))
        Return lineFormat
    End Function
    Private Function VersionMessage(MyTools As SEAddinTools) As String
        ' don't show version on help screen
        If MyTools.SEMainVersion = 0 Then
            ' A main version of 0 shows "unknown" instead of printing the version object.
            Return "Computer: " + My.Computer.Name + ", installed Solid Edge Version unknown"
        Else
            Return "Computer: " + My.Computer.Name +
            ", installed Solid Edge Version: " + MyTools.SEVersion.ToString()
        End If
    End Function
    ''' <summary>
    ''' print summary of license information, if doVerbose is true we have more information
    ''' </summary>
    ''' <remarks></remarks>
    Private Function LicenseHeaderString(thisLic As ILicenseProvider, doVerbose As Boolean) As String
        ' The string starts with vbCrLf even without verbose, so the license type always begins on
        ' a new line.
        Dim resultLine As String = ""
        If doVerbose Then
            resultLine = "Solid Edge version: " & thisLic.RequestedProductVersion.ToString()
            ' The license version line is added only when its major part is positive.
            If thisLic.LicenseSource.LicenseProductVersion.Major > 0 Then
                resultLine &= vbCrLf & "License version:    " & thisLic.LicenseSource.LicenseProductVersion.ToString()
            End If
        End If
        resultLine &= vbCrLf & "License type:       " & thisLic.LicenseSource.LicenseType.ToString()
        ' Demo shows its start and end dates as short dates, Subscription shows the license count
        ' and end date, and Normal adds nothing.
        If thisLic.LicenseSource.LicenseType = ILicenseProviderReader.ELicenseType.Demo Then
            resultLine &= ", " & FormatDateTime(thisLic.LicenseSource.LicenseStart, DateFormat.ShortDate) _
                & " - " & FormatDateTime(thisLic.LicenseSource.LicenseEnd, DateFormat.ShortDate)
            ' no extra license end info for normal license
        ElseIf thisLic.LicenseSource.LicenseType = ILicenseProviderReader.ELicenseType.Subscription Then
            resultLine &= String.Format(", {0} licenses valid until {1:d}",
                thisLic.LicenseSource.LicenseCount, thisLic.LicenseSource.LicenseEnd)
        End If
        Return resultLine
    End Function
    ''' <summary>
    ''' Builds one table row for license idx, looking up the tool by the license index to fill in
    ''' the name, enable state and version check.
    ''' </summary>
    Private Function LicenseLineString(lineFormat As String, idx As Integer,
                                 thisLics As ILicenseProviderReader, myTools As SEAddinTools) As String
        Dim resultLine As String = ""

        Dim licShortname As String = ""
        Dim toolName = ""
        Dim toolDate = ""
        Dim SEVersion As Integer = 0
        Dim toolVersion = ""
        Dim toolEnabled As String = "OFF"

        Dim licCheck As String = ""

        ' An empty short name yields "", which the callers still print as an empty line.
        If thisLics.LicenseInfos(idx).LicShortName = "" Then
            Return ""
        End If
        Try
            licShortname = thisLics.LicenseInfos(idx).LicShortName
            ' A license whose index matches no installed tool shows "Tool not found!", "Unused",
            ' OFF and version 0.
            If Not myTools.ContainsKey(thisLics.LicenseInfos(idx).LicIndex) Then
                toolName = "Tool not found!"
                licCheck = "Unused"
            Else
                toolName = myTools.Item(thisLics.LicenseInfos(idx).LicIndex).SEToolInfo.ToolName
                SEVersion = myTools.Item(thisLics.LicenseInfos(idx).LicIndex).SEToolInfo.ToolSEVersion
                If myTools.Item(thisLics.LicenseInfos(idx).LicIndex).Enabled Then
                    toolEnabled = "ON"
                End If
                ' "OK" only when the tool's host version equals the installed main version; for
                ' example, main 11 and tool 10 give "Tool Version?".
                licCheck = "Tool Version?"
                If myTools.SEMainVersion = myTools.Item(thisLics.LicenseInfos(idx).LicIndex).SEToolInfo.ToolSEVersion Then
                    licCheck = "OK"
                End If
                toolDate = myTools.Item(thisLics.LicenseInfos(idx).LicIndex).AsmName
                toolVersion = myTools.Item(thisLics.LicenseInfos(idx).LicIndex).FileVersion
            End If
            ' The six values match the six columns set up by LicTableHeader.
            resultLine = String.Format(lineFormat, thisLics.LicenseInfos(idx).LicIndex, licShortname, toolEnabled, toolName, SEVersion, licCheck)
        Catch ex As Exception
            ' An exception while building the row is turned into a text row instead of being
            ' passed up.
            Return "Exception: " & ex.Message
        End Try
        Return resultLine
    End Function

    ''' <summary>
    ''' Writes the source licenses to the destination, then enables every tool that needs a license;
    ''' it returns True only when the write succeeded.
    ''' </summary>
    Private Function StoreNewLicenses(licenseProvider As ILicenseProvider, tools As SEAddinTools, doVerbose As Boolean)

        Dim StoreLicReturn As Boolean = False
        ' Read license from temporary file and check if we need an update

        If licenseProvider Is Nothing Or tools Is Nothing Then
            ' With no provider or no tools nothing is written and False is returned, which
            ' ReadLicenses reports as an access-rights problem.
            Return False
        ElseIf licenseProvider.LicenseDestination Is Nothing And licenseProvider.LicenseSource.LicenseProductVersion.Major <= 0 Then
            Return False
        Else
            Console.WriteLine(tools.Count & " tools installed")
            If doVerbose Then
                Console.WriteLine(LicenseHeaderString(licenseProvider, doVerbose))
            End If

            ' Maps the reader's license type to the writer's; Unknown and Undefined both become
            ' Undefined.
            Dim licenseType As ILicenseProviderWriter.ELicenseType
            Select Case licenseProvider.LicenseSource.LicenseType
                Case ILicenseProviderReader.ELicenseType.Normal
                    licenseType = ILicenseProviderWriter.ELicenseType.Normal
                Case ILicenseProviderReader.ELicenseType.Demo
                    licenseType = ILicenseProviderWriter.ELicenseType.Demo
                Case ILicenseProviderReader.ELicenseType.Subscription
                    licenseType = ILicenseProviderWriter.ELicenseType.Subscription
                Case Else
                    licenseType = ILicenseProviderWriter.ELicenseType.Undefined
            End Select

            ' Normal licenses are written without dates, while every other type also passes the
            ' start and end dates.
            If licenseType = ILicenseProviderWriter.ELicenseType.Normal Then
                StoreLicReturn = licenseProvider.LicenseDestination.WriteLicenses(tools.SEVersion, tools.ToolsLicensedCount,
                    licenseType, licenseProvider.LicenseSource.LicenseCount, licenseProvider.LicenseSource.LicenseInfos)
            Else
                StoreLicReturn = licenseProvider.LicenseDestination.WriteLicenses(tools.SEVersion, tools.ToolsLicensedCount,
                    licenseType, licenseProvider.LicenseSource.LicenseCount, licenseProvider.LicenseSource.LicenseStart, licenseProvider.LicenseSource.LicenseEnd,
                    licenseProvider.LicenseSource.LicenseInfos)
            End If

            ' A failed write returns False before any tool is enabled.
            If Not StoreLicReturn Then
                Console.WriteLine("Error saving licenses!")
                Return False
            Else
                Console.WriteLine("License saved.")
                Console.WriteLine("")
            End If
            ' Every tool that needs a license is enabled here; UpdateEnables runs afterwards in
            ' ReadLicenses, so -o can still switch individual tools off.
            For iTool As Integer = 0 To tools.Count - 1
                If tools.Values(iTool).NeedsLicense Then
                    tools.Values(iTool).SetEnabled(True)
                End If
            Next
            ' tools will be enabled or disabled
        End If

        Return True

    End Function
    ''' <summary>
    ''' Enable/disable tools
    ''' </summary>
    ''' <param name="switchOff"></param>
    ''' <param name="tools"></param>
    ''' <remarks></remarks>
    Private Sub UpdateEnables(ByVal switchOff As String, ByVal tools As SEAddinTools, ByVal doVerbose As Boolean)
        ' Nothing means -o was not given, so no enable flags change.
        If Not switchOff Is Nothing Then

            Console.WriteLine("Switch tools off= " & switchOff)

            ' For example, "3:abc" splits into "3", treated as a tool number, and "abc", treated
            ' as a short name.
            Dim disableTools As String() = switchOff.Split(":"c)

            For iTool As Integer = 0 To disableTools.Count - 1

                ' find out whether command line has short name or tool number
                Dim disableShortName As String = ""
                Dim disableToolNumber As Integer = -1
                Dim toolFound As SEAddinToolInfo = Nothing

                Try
                    ' On a failed parse TryParse sets the number to 0 and the text is used as a
                    ' short name.
                    If Not Integer.TryParse(disableTools(iTool), disableToolNumber) Then
                        disableShortName = disableTools(iTool)
                    End If
                    ' An empty segment, as in "3::4", fails to parse but has no short name, so it
                    ' falls to the number check with 0 and is reported as a wrong tool number.
                    If disableShortName <> "" Then
                        toolFound = tools.Tools.Where(Function(T) T.SEToolInfo.ToolShortName = disableShortName).FirstOrDefault()
                    ElseIf disableToolNumber > 0 And disableToolNumber < 100 Then
                        toolFound = tools.Tools.Where(Function(T) T.SEToolInfo.ToolIndex = disableToolNumber).FirstOrDefault()
                    Else
                        Console.WriteLine("Wrong Tool Number: """ & disableTools(iTool) & """")
                        Continue For
                    End If

                    ' An unmatched name or number is reported and the loop moves on to the next
                    ' entry.
                    If toolFound Is Nothing Then
                        Console.WriteLine(String.Format("Tool '{0}' not found", disableTools(iTool)))
                        Continue For
                    End If

                    Dim toolVersion As Integer = toolFound.SEToolInfo.ToolSEVersion
                    ' A tool version of 0 or the host main version may be disabled; any other
                    ' version is reported and left unchanged.
                    If (toolVersion = 0 Or toolVersion = tools.SEMainVersion) Then
                        ' only disable tools which are linked with the same Solid Edge edition
                        ' don't touch the enable flags of tools which aren't found
                        toolFound.SetEnabled(False)
                        If doVerbose Then
                            Console.WriteLine(String.Format("Disable Tool: {0} ""{1}""", toolFound.SEToolInfo.ToolIndex, toolFound.SEToolInfo.ToolName))
                        End If
                    Else
                        Console.WriteLine(String.Format("Wrong Tool Version: {0} ""{1}"", Solid Edge Version is {2}",
                                                        toolVersion, toolFound.SEToolInfo.ToolName, tools.SEVersion))
                    End If

                Catch ex As Exception
                    ' An exception on one entry is reported and the remaining entries are still
                    ' processed.
                    Console.WriteLine("Wrong Tool: """ & disableTools(iTool) & """")
                End Try

            Next


        End If
    End Sub
    ''' <summary>
    ''' For logging only: Print the Summary of the current state
    ''' </summary>
    ''' <param name="thisTools"></param>
    ''' <remarks></remarks>
    Private Sub WriteSummary(thisTools As SEAddinTools)

        ' Lists only problem tools: a wrong version is reported first, then a disabled tool, and
        ' enabled tools with a valid version print nothing.
        Dim disabledName As String

        Console.WriteLine("Summary:")

        For i As Integer = 0 To thisTools.Count - 1
            ' The wrong-version test comes first, so a tool that fails it is shown as wrong
            ' version even if it is also disabled.
            If Not thisTools.Tools(i).SEToolInfo.HasValidVersion Then
                disabledName = String.Format("Tool {0} ""{1}"" has wrong version {2}, disabled",
                                             thisTools.Tools(i).ToolKeyIndex, thisTools.Tools(i).SEToolInfo.ToolShortName,
                                             thisTools.Tools(i).SEToolInfo.ToolSEVersion)

            ElseIf Not thisTools.Tools(i).Enabled Then
                disabledName = String.Format("Tool {0} ""{1}"" disabled",
                                             thisTools.Tools(i).ToolKeyIndex, thisTools.Tools(i).SEToolInfo.ToolShortName)
            Else
                Continue For
            End If
            Console.WriteLine(disabledName)
        Next
    End Sub

End Module

Imports LicenseCommandVB.VALRETIA.Common
Imports VALRETIA.Framework.Text
Imports LicenseCommandVB.VALRETIA
Imports System.IO
Imports System.Threading

''' <summary>
''' VALRETIA License Tool
''' </summary>
Module LicenseTool
    ''' <summary>
    ''' An empty string means -g was not given; a non-empty value makes Main save it as the global
    ''' preferences path before tools are located.
    ''' </summary>
    Private globalPath As String = ""
    Private showHelp As Boolean
    ''' <summary>
    ''' Set by -q, this makes Main print the installed licenses instead of reading a license file.
    ''' </summary>
    Private query As Boolean
    ''' <summary>
    ''' Set by -v, this adds the tool table and the per-license table to the query and store output.
    ''' </summary>
    Private verbose As Boolean
    ''' <summary>
    ''' These values reach the process as Environment.ExitCode; early aborts set it directly, and
    ''' other paths set it at the end of Main.
    ''' </summary>
    Public Enum EExitCode As Integer
        Success = 0
        InvalidArgument = 1
        MissingArgument = 2
        InvalidLicenseFile = 3
        InvalidLicense = 4
        InsufficientAccessRights = 5
        LicenseExpired = 6
        InvalidGlobalPath = 7
        NoSolidEdge = 8
        NoVALRETIATools = 9
        VALRETIAToolsLoadError = 10
        UnkownError = 20
    End Enum

    ''' <summary>
    ''' This stays Nothing unless -f is given, and Main tests for Nothing before File.Exists.
    ''' </summary>
    Private LicenseFile As String

    ''' <summary>
    ''' Holds the raw -o value, colon-separated tool numbers or short names, which StoreNewLicenses
    ''' applies after licenses are saved.
    ''' </summary>
    Private SwitchOff As String
    <STAThread>
    Sub Main()

        Dim mainNLS As NLS
        Dim culture = Thread.CurrentThread.CurrentUICulture.Name
        Dim cp As New CommandParser("VALRETIA License Utility")
        Dim exitCode As EExitCode = EExitCode.Success
        Dim VALRETIATools As SEAddinTools = Nothing

        ' Each lambda only stores its value in a module field, so those fields are meaningful only
        ' after cp.Parse runs.
        cp.Argument("f", "filename", "License File Name", "Path to license file", 1, Sub(p, v) LicenseFile = v)
        cp.Argument("q", "query", "Query existing licenses", Sub(p, v) query = True)
        cp.Argument("v", "Verbose", "Verbose output", Sub(p, v) verbose = True)
        cp.Argument("o", "off", "Switch off tools, format <x>[:<y>:...] (x, y are tool numbers or tool short names)", "switch off tool", 1, Sub(p, v) SwitchOff = v)
        cp.Argument("g", "global", "Path to global preference files", "global preferences path", 1, Sub(p, v) globalPath = v)
        cp.Argument("?", "help", "Shows the help screen.", 4, Sub(p, v) showHelp = True)

        cp.Parse()

        ' Unknown arguments win over missing ones; both print the help text and give
        ' InvalidArgument.
        If cp.UnknownCommands.Count > 0 Then
            For Each cmd In cp.UnknownCommands
                Console.WriteLine("Invalid command: {0}", cmd)
            Next
            Console.WriteLine(cp.GetHelp)
            exitCode = EExitCode.InvalidArgument
        ElseIf cp.MissingRequiredCommands.Count > 0 And Not showHelp Then
            For Each cmd In cp.MissingRequiredCommands
                Console.WriteLine("ERROR: Missing argument: {0}", cmd)
            Next
            Console.WriteLine(cp.GetHelp)
            exitCode = EExitCode.InvalidArgument
        ElseIf Not showHelp Then

            ' A SEMainVersion of 0 means no Solid Edge was detected, and the run aborts with
            ' NoSolidEdge.
            VALRETIATools = New SEAddinTools(False)
            Dim backToNormal As Boolean = False
            If VALRETIATools.SEMainVersion > 0 Then

                ' The global path is saved before SetToolsPath and CalculateGlobalPathInfo run. A
                ' directory that does not exist aborts at once, and Exit Sub skips the final
                ' exit-code assignment, which is why the code sets Environment.ExitCode here.
                If globalPath <> "" Then
                    If Directory.Exists(globalPath) Then
                        VALRETIATools.SaveGlobalPath(globalPath)
                        Console.WriteLine("Global preference path set to:  " & globalPath)
                        ' Marks a run whose job may only be setting the global path; without -f
                        ' and -q it then ends quietly instead of reporting a missing license file.
                        backToNormal = True
                    Else
                        Console.WriteLine("Global preference path not found!!  " & globalPath)
                        Environment.ExitCode = EExitCode.InvalidGlobalPath
                        Exit Sub
                    End If
                End If
                ' look for VALRETIA SE Tools
                Dim toolsGlobalPath = VALRETIATools.SetToolsPath(My.Application.Info.DirectoryPath & "\Tools")
                ' An empty ToolPath means no tools were found under the application's Tools
                ' folder; the code records NoVALRETIATools but still goes on to the query or
                ' license step.
                If VALRETIATools.ToolPath = "" Then
                    Console.WriteLine("No VALRETIA SE Tools found in " & My.Application.Info.DirectoryPath & "\Tools")
                    exitCode = EExitCode.NoVALRETIATools
                    ' Sonst alle vorhandenen Tools laden
                Else
                    VALRETIATools.CalculateGlobalPathInfo(toolsGlobalPath)
                    ' The language object reads its files from the application's Languages folder,
                    ' uses the culture the tools report, and is handed to LoadPBUSETools.
                    mainNLS = New NLS
                    mainNLS.AppName = My.Application.Info.AssemblyName
                    mainNLS.LangFilePath = My.Application.Info.DirectoryPath & "\Languages"
                    mainNLS.Language = VALRETIATools.Culture

                    VALRETIATools.LoadPBUSETools(Nothing, Nothing, Nothing, False, mainNLS)

                    ' Any non-empty ToolErrors text stops the run before licenses are read or
                    ' stored.
                    If VALRETIATools.ToolErrors <> "" Then
                        Console.WriteLine("Errors while loading VALRETIA SE Tools" & vbCrLf & VALRETIATools.ToolErrors)
                        Environment.ExitCode = EExitCode.VALRETIAToolsLoadError
                        Exit Sub
                    End If
                End If
            Else
                Console.WriteLine("Install Solid Edge first")
                Environment.ExitCode = EExitCode.NoSolidEdge
                Exit Sub
            End If
            ' The query path leaves exitCode as it is, so it reports Success or the earlier
            ' NoVALRETIATools.
            If query Then
                Console.WriteLine("Query Licenses" & IIf(verbose, " (verbose)", ""))
                QueryLicenses(VALRETIATools)
            Else
                If LicenseFile Is Nothing Then
                    ' With only -g given, Exit Sub skips the final assignment, and
                    ' Environment.ExitCode keeps whatever it already held.
                    If backToNormal Then
                        Exit Sub
                    End If
                    Console.WriteLine(cp.GetHelp)
                    exitCode = EExitCode.InvalidLicenseFile
                ElseIf Not File.Exists(LicenseFile) Then
                    Console.WriteLine(String.Format("License file not found: {0}", LicenseFile))
                    exitCode = EExitCode.InvalidLicenseFile
                Else
                    Console.WriteLine("Set VALRETIA SE Tools Licenses" & IIf(verbose, " (verbose)", ""))
                    Console.WriteLine("LicenseFile = " & LicenseFile.ToString)
                    ' The outcome of reading, evaluating and storing the file becomes the exit
                    ' code.
                    exitCode = ReadLicenses(VALRETIATools)
                End If
            End If
        Else
            ' A help request prints the help text, and exitCode stays Success.
            Console.WriteLine(cp.GetHelp)
        End If

        ' Paths that did not abort earlier apply their exitCode here.
        Environment.ExitCode = exitCode
        Exit Sub

    End Sub
    ''' <summary>
    ''' Reads and decrypts the file, then has the license object evaluate it against the installed
    ''' Solid Edge main version. exitCode starts at Success (0), so a run where ValidLicenses is
    ''' false, or where SEMainVersion is 0, also returns Success. Each GoTo only jumps to the shared
    ''' Return.
    ''' </summary>
    Private Function ReadLicenses(installedTools As SEAddinTools) As EExitCode
        Dim exitCode As EExitCode
        Try
            If File.Exists(LicenseFile) Then
                If installedTools.SEMainVersion > 0 Then
                    Dim theseLicenses As New VALRETIATools_Licenses
                    Dim myCryptString = ReadLicenseFile(LicenseFile)
                    ' A positive evaluation result accepts the file and zero or below rejects it;
                    ' a result of 0, for example, takes the Case <= 0 branch.
                    Select Case theseLicenses.EvaluateLicenseString(myCryptString, installedTools.SEMainVersion)
                        Case > 0 ' This is a right license file, evaluate it
                            ' The license object is tied to the installed main version before
                            ' ValidLicenses is checked and anything is stored.
                            theseLicenses.ForceSEVersion(installedTools.SEMainVersion)
                            ' Tool defaults come from the file's licenses before StoreNewLicenses
                            ' persists them and applies enables and switch-offs, so -o can
                            ' override those defaults.
                            If theseLicenses.ValidLicenses Then
                                ' set tools defaults
                                installedTools.SetAllToolLicenses(theseLicenses)
                                ' update according to license file
                                If StoreNewLicenses(theseLicenses, installedTools, SwitchOff) Then
                                    Console.WriteLine("Licenses stored")
                                Else
                                    ' A False result from StoreNewLicenses is always reported as
                                    ' missing administrator rights.
                                    Console.WriteLine("Need to be administrator to store licenses")
                                    exitCode = EExitCode.InsufficientAccessRights
                                    GoTo ReadLicensesEndWithExitCode
                                End If
                                ' Expiry is checked only after storing, so an expired file is
                                ' still saved but exits with LicenseExpired; 0 days left, meaning
                                ' it ends today, already counts as expired.
                                If theseLicenses.DaysToLicenseEnd(Date.Today) <= 0 Then
                                    exitCode = EExitCode.LicenseExpired
                                    GoTo ReadLicensesEndWithExitCode
                                End If
                            End If
                        Case <= 0
                            Console.WriteLine("Wrong license file:")
                            ' The message is chosen by comparing versions: a file version of 2
                            ' with Solid Edge 3 installed gives the version message, and otherwise
                            ' the file is called invalid.
                            If theseLicenses.LicenseFileVersion < installedTools.SEMainVersion Then
                                Console.WriteLine(String.Format("Invalid Solid Edge Version ({0}), License only valid up to version: {1} ", installedTools.SEMainVersion.ToString, theseLicenses.LicenseFileVersion.ToString))
                            Else
                                Console.WriteLine("This is no valid VALRETIA license file: " & LicenseFile)
                            End If
                            exitCode = EExitCode.InvalidLicense
                            GoTo ReadLicensesEndWithExitCode
                    End Select
                End If
            Else
                Console.WriteLine("File not found:  " & LicenseFile)
                exitCode = EExitCode.InvalidLicenseFile
                GoTo ReadLicensesEndWithExitCode
            End If
        Catch ex As Exception
            ' Any exception during reading, decryption, evaluation or storing ends here with
            ' UnkownError.
            Console.WriteLine("File not found:  " & LicenseFile)
            exitCode = EExitCode.UnkownError
            GoTo ReadLicensesEndWithExitCode
        End Try
ReadLicensesEndWithExitCode:
        Return exitCode
    End Function

    ''' <summary>
    ''' Prints the machine and version line, loads the stored licenses for the installed main
    ''' version, then prints language, global path details, tool count, the license header, an
    ''' optional tool table and the license rows. Nothing past the version line is printed when
    ''' ToolErrors is non-empty.
    ''' </summary>
    Private Sub QueryLicenses(myTools As SEAddinTools)

        Console.WriteLine(VersionMessage(myTools))
        If myTools.SEMainVersion > 0 Then
            ' Lizenzdaten für alle VALRETIA SE Tools laden
            Dim currentLicenses As New VALRETIATools_Licenses
            currentLicenses.ReadAllLicenses(myTools.SEMainVersion)

            If myTools.ToolErrors = "" Then
                If myTools IsNot Nothing Then
                    Console.WriteLine("Language:    " & myTools.CultureResult)
                    ' A network global path that is offline also shows how long it has been
                    ' offline and which local offline copy is in use; a local path that is missing
                    ' shows the fallback path.
                    If myTools.GlobalPathIsOnNetwork Then
                        If myTools.GlobalPathIsOffline Then
                            Console.WriteLine(String.Format("Global Path (network): ""{0}"" ", myTools.SavedGlobalPreferencesPath))
                            Console.WriteLine(String.Format("Offline since {0} hour(s)", myTools.OfflineHours))
                            Console.WriteLine(String.Format("Use offline files in  ""{0}""", myTools.GlobalPreferencesPath))
                        Else
                            Console.WriteLine(String.Format("Global Path (network): ""{0}""", myTools.SavedGlobalPreferencesPath))
                        End If
                    Else
                        Console.WriteLine(String.Format("Global Path: ""{0}""", myTools.SavedGlobalPreferencesPath))
                        If Not myTools.GlobalPathExists Then
                            Console.WriteLine(String.Format("Saved global path not found, use  ""{0}"".", myTools.GlobalPreferencesPath))
                        End If
                    End If
                    Console.WriteLine("Found " & myTools.Count.ToString & " SE Tools")
                    Console.WriteLine()

                    If currentLicenses Is Nothing Then
                        Console.WriteLine("No licenses installed")
                    Else
                        ' Zero licensed tools prints the same message as having no license object.
                        If currentLicenses.LicenseToolCount = 0 Then
                            Console.WriteLine("No licenses installed")
                        Else
                            Console.WriteLine("Licenses for VALRETIA SE Tools:")
                            ' print license header
                            Console.WriteLine(LicenseHeaderString(currentLicenses))
                            ' Licenses are applied to the tools before the verbose table, so its
                            ' Enabled column ("o" enabled, "x" disabled) reflects them.
                            myTools.SetAllToolLicenses(currentLicenses)
                            If verbose Then
                                Console.WriteLine("Tools in " & myTools.ToolPath)
                                Dim aLine As String
                                aLine = ToolTableHeader()
                                For Each aTool In myTools.Tools
                                    ' The composite format returned by ToolTableHeader keeps every
                                    ' row in line with the header columns.
                                    Console.WriteLine(aLine,
                                                      aTool.ToolIndex,
                                                      IIf(aTool.Enabled, "o", "x"),
                                                      aTool.ToolShortName,
                                                      aTool.ToolName,
                                                      aTool.ToolSEVersion,
                                                      aTool.FileVersion,
                                                      aTool.AsmName)
                                Next
                            End If
                            Dim theLine As String

                            theLine = LicTableHeader()
                            ' print license for VALRETIA tools
                            For i = 0 To currentLicenses.MaxIndex - 1
                                ' Indexes run from 0 to MaxIndex-1, and slots with a LicIndex of 0
                                ' or less are skipped.
                                If currentLicenses.TheseLicenses(i).LicIndex > 0 Then
                                    Console.WriteLine(LicenseLineString(theLine, i, currentLicenses, myTools))
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Prints the header row and a dashed separator with the same composite format and returns that
    ''' format for the rows; a negative width left-aligns, so for example the 30-character Name
    ''' column pads on the right.
    ''' </summary>
    Private Function LicTableHeader() As String
        Dim theLine As String
        theLine = "|{0,3}|{1,-15}|{2,-6}|{3,-30}|{4,-4}|{5,-8}|"
        Console.WriteLine(theLine, "#", "Tool", "Enable", "Name", "V.", "License")
        Console.WriteLine(theLine, New String("-", 3), New String("-", 15), New String("-", 6), New String("-", 30), New String("-", 4), New String("-", 8))

        Return theLine
    End Function

    ''' <summary>
    ''' Works like LicTableHeader for the verbose tool listing; the one-character E column holds the
    ''' enabled mark.
    ''' </summary>
    Private Function ToolTableHeader() As String
        Dim theLine As String

        theLine = "|{0,3}|{1,1}|{2,-15}|{3,-30}|{4,10}|{5,-15}|{6,-24}|"
        Console.WriteLine(theLine, "#", "E", "Tool", "Description", "SE Vers.", "File Version", "Tool file")
        Console.WriteLine(theLine, New String("-", 3), New String("-", 1), New String("-", 15), New String("-", 30), New String("-", 10), New String("-", 15), New String("-", 24))

        Return theLine
    End Function

    '''<summary>
    ''' Get Version Message
    '''</summary>
    Private Function VersionMessage(ByVal MyTools As SEAddinTools) As String

        ' A main version of 0 is shown as unknown; otherwise the full SEVersion is printed.
        If MyTools.SEMainVersion = 0 Then
            Return "Computer: " & My.Computer.Name & ", installed Solid Edge Version unknown"
        Else
            Return "Computer: " & My.Computer.Name & ", installed Solid Edge Version: " & MyTools.SEVersion.ToString
        End If
    End Function

    '''<summary>
    ''' Form LicenseHeaderString
    '''</summary>
    Private Function LicenseHeaderString(ByVal thisLic As VALRETIATools_Licenses) As String
        Dim result As String

        ' Builds a multi-line text with vbCrLf. The license version line appears only when
        ' LicenseFileVersion is above 0; Demo licenses add a from-to date range, and Subscription
        ' licenses add the count and a short-date expiry ({1:d}).
        result = "Solid Edge version: " & thisLic.LicenseVersion.ToString
        If thisLic.LicenseFileVersion > 0 Then
            result &= vbCrLf & "License version:    " & thisLic.LicenseFileVersion.ToString
        End If
        result &= vbCrLf & "License type:       " & thisLic.LicenseFormName
        If thisLic.LicenseForm = VALRETIATools_Licenses.ELicenseForm.Demo Then
            result &= ", " & FormatDateTime(thisLic.LicenseValidFrom, DateFormat.ShortDate) & " - " & FormatDateTime(thisLic.LicenseValidTo, DateFormat.ShortDate)
        ElseIf thisLic.LicenseForm = VALRETIATools_Licenses.ELicenseForm.Subscription Then
            result &= String.Format(", {0} licenses valid until {1:d}", thisLic.LicenseCount, thisLic.LicenseValidTo)
        End If

        Return result
    End Function

    '''<summary>
    ''' Format a license line
    '''</summary>
    Private Function LicenseLineString(ByVal lineFormat As String, ByVal idx As Integer, thisLics As VALRETIATools_Licenses, myTools As SEAddinTools) As String

        ' Defaults used when the licensed index has no installed tool: "OFF", version 0. An empty
        ' LicName returns an empty string, which prints as a blank line.
        Dim thisLine As String = ""
        Dim thisShortName As String = ""
        Dim toolEnabled As String = "OFF"
        Dim thisName As String = ""
        Dim thisVersion As Integer = 0
        Dim ResultString As String = ""
        With thisLics.TheseLicenses(idx)

            If .LicName <> "" Then
                Try

                    thisShortName = .LicShortName

                    ' A license whose index matches no installed tool is shown as "Tool not
                    ' found!" and "Unused".
                    If Not myTools.ContainsKey(.LicIndex) Then
                        thisName = "Tool not found!"
                        ResultString = "Unused"
                    Else
                        thisName = myTools.Item(.LicIndex).ToolName
                        thisVersion = myTools.Item(.LicIndex).ToolSEVersion
                        If myTools.Item(.LicIndex).Enabled Then
                            toolEnabled = "ON"
                        End If
                        ' "OK" only when the tool's SE version equals the installed main version
                        ' exactly.
                        If myTools.SEMainVersion = myTools.Item(.LicIndex).ToolSEVersion Then
                            ResultString = "OK"
                        Else
                            ResultString = "Tool Version?"
                        End If
                        Dim toolFileName As String = myTools.Item(.LicIndex).AsmName
                        Dim fileVersion As String = myTools.Item(.LicIndex).FileVersion
                    End If

                    thisLine = String.Format(lineFormat, .LicIndex, thisShortName, toolEnabled, thisName, thisVersion, ResultString)


                Catch ex As Exception
                    ' An exception becomes the row text itself, so one bad entry does not stop the
                    ' table.
                    Return "Exception: " & ex.Message
                End Try
            End If

        End With

        Return thisLine

    End Function

    Private Function ReadLicenseFile(FileName As String) As String

        ' Leading lines that start with ";" are skipped, and the first other line is the encrypted
        ' header. Every later line is appended with a "#" prefix, so lines ";c", "H", "a", "b"
        ' give DecryptText("H") & "#a#b". If no such line exists, ReadLine returns Nothing and
        ' StartsWith throws, which ReadLicenses catches.
        Dim LicFileStream As New FileStream(FileName, FileMode.Open, FileAccess.Read)
        Dim LicReader As New StreamReader(LicFileStream)
        ' read first line, version header
        Dim tmpString As String = ""
        Dim LicString As String = ""
        Do
            tmpString = LicReader.ReadLine
        Loop While tmpString.StartsWith(";")
        ' read all other lines
        Do Until LicReader.EndOfStream
            LicString &= "#" & LicReader.ReadLine
        Loop
        LicReader.Close()
        LicFileStream.Close()
        ' decrypt text
        Return MOD_Crypt.DecryptText(tmpString) & LicString
    End Function

    ''' <summary>
    ''' Returns False when there are no tools, when LicenseVersion is 0 or below (LicSaved keeps its
    ''' default False), or when SaveAllLicenses fails. After a successful save it enables licensed
    ''' tools, prints the optional table, applies the switch-offs, and prints a summary.
    ''' </summary>
    Private Function StoreNewLicenses(ByRef thisFileLics As VALRETIATools_Licenses, ByRef thisTools As SEAddinTools, SwitchOff As String) As Boolean
        Dim LicSaved As Boolean
        If thisTools Is Nothing Then
            Return False
        Else
            Console.WriteLine(thisTools.Count & " tools installed")
            If verbose Then
                Console.WriteLine(LicenseHeaderString(thisFileLics))
            End If
            ' valid license means valid version, license expiring date ????
            If thisFileLics.LicenseVersion > 0 Then
                ' save licence in Reg (only admin) + global path (for users)
                LicSaved = thisFileLics.SaveAllLicenses()
                If LicSaved Then
                    Console.WriteLine("License saved.")
                    Console.WriteLine("")
                    ' windows seems to return the tools with licenses in a
                    ' weired sequence, need thisFileLics to get license for the right
                    ' tool numbers
                    For i = 0 To thisTools.Count - 1
                        ' Every tool that needs a license is enabled first, so the -o list
                        ' processed later can still turn it off.
                        If thisTools.Values(i).NeedsLicense Then
                            thisTools.Values(i).SetEnabled(True)
                        End If
                    Next
                    ' print more details for admin
                    If verbose Then
                        Dim theLine As String
                        theLine = LicTableHeader()
                        ' print license for VALRETIA tools
                        For i = 0 To thisFileLics.MaxIndex - 1
                            If thisFileLics.TheseLicenses(i).LicIndex > 0 Then
                                Console.WriteLine(LicenseLineString(theLine, i, thisFileLics, thisTools))
                            End If
                        Next
                    End If
                    ' look for tools to disable
                    If SwitchOff IsNot Nothing Then
                        Dim toolList As String()
                        ' "30:draftfile" splits into "30", handled by index, and "draftfile",
                        ' handled by short name.
                        toolList = SwitchOff.Split(":")
                        Console.WriteLine("Switch tools off= " & SwitchOff)
                        For i = 0 To toolList.Count - 1
                            Dim thisTool As SEAddinToolInfo = Nothing
                            Dim toolNumber = -1
                            Dim toolName = ""
                            Dim toolSEVersion As Integer
                            Try
                                ' A failed TryParse sets toolNumber to 0; an empty segment, as in
                                ' "30::x", therefore takes the index branch with 0 and is rejected
                                ' as a wrong tool number.
                                If Not Integer.TryParse(toolList(i), toolNumber) Then
                                    toolName = toolList(i)
                                End If
                                If toolName <> "" Then
                                    ' Disable tool via short name, eg 'draftfile'
                                    thisTool = thisTools.GetToolInfoByShortName(toolName)
                                Else
                                    ' Disable tool by index number, eg '30'
                                    If toolNumber <= 0 Or toolNumber >= 100 Then
                                        ' Only index numbers from 1 to 99 are looked up.
                                        Console.WriteLine("Wrong Tool Number: """ & toolList(i) & """")
                                        Continue For
                                    Else
                                        thisTool = thisTools.GetToolInfoByIndex(toolNumber)
                                    End If
                                End If
                                If thisTool Is Nothing Then
                                    Console.WriteLine(String.Format("Tool '{0}' not found", toolList(i)))
                                Else
                                    toolSEVersion = thisTool.ToolSEVersion
                                    ' A tool is disabled only when its SE version is 0 or matches
                                    ' the installed main version; any other version is reported
                                    ' and left as it is.
                                    If toolSEVersion = 0 Or toolSEVersion = thisTools.SEMainVersion Then
                                        ' disable tool
                                        thisTool.SetEnabled(False)
                                        If verbose Then
                                            Console.WriteLine(String.Format("Disable Tool: {0} ""{1}""", thisTool.ToolIndex, thisTool.ToolName))
                                        End If
                                    Else
                                        Console.WriteLine(String.Format("Wrong Tool Version: {0} ""{1}"", Solid Edge Version is {2}", toolSEVersion, thisTool.ToolName, thisTools.SEVersion))
                                    End If
                                End If
                            Catch ex As Exception
                                ' An exception for one entry is reported, and the loop moves on to
                                ' the next entry.
                                Console.WriteLine("Wrong Tool: """ & toolList(i) & """")
                            End Try
                        Next
                    End If
                    ' Summary
                    Console.WriteLine("Summary:")
                    ' Tools with a valid version are listed only when disabled; tools with a wrong
                    ' version are always listed as disabled, with that version.
                    For i As Integer = 0 To thisTools.Count - 1
                        If thisTools.Values(i).HasValidVersion Then
                            If Not thisTools.Values(i).Enabled Then
                                Console.WriteLine(String.Format("Tool {0} ""{1}"" disabled", thisTools.Values(i).ToolKeyIndex, thisTools.Values(i).ToolShortName))
                            End If
                        Else
                            Console.WriteLine(String.Format("Tool {0} ""{1}"" has wrong version {2}, disabled", thisTools.Values(i).ToolKeyIndex, thisTools.Values(i).ToolShortName, thisTools.Values(i).ToolSEVersion))
                        End If
                    Next
                End If
            End If

            ' True only when SaveAllLicenses succeeded; the switch-off outcomes do not affect the
            ' result.
            Return LicSaved
        End If
    End Function

End Module

Imports System.Diagnostics

''' <summary>
''' A copy of LicenseCommand.exe with its libraries, language files and two built tools in a temporary
''' folder, run with a user registry of its own (HOME points into the folder); while it runs, BaseURLs
''' of the machine registry name a web server on this machine.
''' </summary>
Public Class LicenseCommandPlace
    Implements IDisposable

    ''' <summary>
    ''' The field initializer runs before the constructor body, so the copied folder already exists
    ''' when New creates "home" inside it.
    ''' </summary>
    Public ReadOnly Root As String = MakeAddinFolder(FREE_TOOL_DLL, LICENSED_TOOL_DLL)
    Private ReadOnly _Server As New LocalServer
    Private ReadOnly _Registry As New RegistryPlaces

    Public Sub New()
        ' HOME is pointed at this folder for every run, so it must exist before the first call.
        Directory.CreateDirectory(Path.Combine(Root, "home"))
        ' The machine-wide BaseURLs value names the LocalServer of this fixture for as long as the
        ' fixture lives; Dispose hands it back to RegistryPlaces.
        _Registry.SetValue("HKEY_LOCAL_MACHINE\" & LoaderPlace.BASE, "BaseURLs", _Server.BaseURL)
    End Sub

    ''' <summary>
    ''' Arguments go to LicenseCommand.exe exactly as a shell user would type them, and the result
    ''' pairs the exit code with the text of both output streams.
    ''' </summary>
    Public Function LicenseCommand(ParamArray args() As String) As (ExitCode As Integer, Output As String)
        Return Run(Path.Combine(Root, "LicenseCommand.exe"), args)
    End Function

    Private Function Run(exe As String, ParamArray args() As String) As (ExitCode As Integer, Output As String)
        Dim Info As New ProcessStartInfo("mono") With {.UseShellExecute = False, .RedirectStandardOutput = True,
            .RedirectStandardError = True, .WorkingDirectory = Root}
        ' Each argument is wrapped in double quotes, so a path with spaces stays one argument:
        ' LicenseCommand("-f", "/tmp/a b.lic") becomes "…/LicenseCommand.exe" "-f" "/tmp/a b.lic".
        Info.Arguments = """" & exe & """ " & String.Join(" ", args.Select(Function(a) """" & a & """"))
        Info.EnvironmentVariables("HOME") = Path.Combine(Root, "home")
        ' MONO_IOMAP=all lets Mono map Windows-style path casing and separators onto the file
        ' system.
        Info.EnvironmentVariables("MONO_IOMAP") = "all"
        ' LoaderPlace sets SE_STANDIN_VERSION in this process; removing it keeps the child from
        ' inheriting that version, which the Query test's expected version relies on.
        Info.EnvironmentVariables.Remove("SE_STANDIN_VERSION")
        Using Proc As Process = Process.Start(Info)
            ' Standard error is drained asynchronously while standard output is read to its end,
            ' so neither pipe can fill up and block the child.
            Dim ErrText = Proc.StandardError.ReadToEndAsync()
            Dim Output As String = Proc.StandardOutput.ReadToEnd()
            ' A run longer than 120000 ms, two minutes, fails the test instead of hanging it.
            Assert.True(Proc.WaitForExit(120000), "LicenseCommand did not end")
            ' Standard output comes first and standard error is appended, so the Contains checks
            ' see messages from either stream.
            Return (Proc.ExitCode, Output & ErrText.Result)
        End Using
    End Function

    ''' <summary>
    ''' Registry values are restored and the server is stopped before the folder with the copied
    ''' program is deleted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _Registry.Dispose()
        _Server.Dispose()
        RemoveFolder(Root)
    End Sub
End Class

''' <summary>
''' LicenseCommand's switches and exit codes (EExitCode) as a person sees them in a shell.
''' </summary>
Public Class LicenseCommandTests
    Implements IClassFixture(Of LicenseCommandPlace)

    Private ReadOnly _Place As LicenseCommandPlace

    ''' <summary>
    ''' As an IClassFixture, one place with its folder, server and registry values serves every test
    ''' of this class.
    ''' </summary>
    Public Sub New(place As LicenseCommandPlace)
        _Place = place
    End Sub

    <Fact>
    Public Sub UnknownSwitch_IsInvalidArgument()
        Dim Result = _Place.LicenseCommand("-x")
        Assert.Equal(1, Result.ExitCode)
        Assert.Contains("Invalid command: -x", Result.Output)
        Assert.Contains("--filename <Path to license file>", Result.Output)
    End Sub

    <Fact>
    Public Sub NeitherQueryNorFile_IsMissingArgument()
        Dim Result = _Place.LicenseCommand()
        Assert.Equal(2, Result.ExitCode)
        Assert.Contains("Use argument -q or -f", Result.Output)
    End Sub

    <Fact>
    Public Sub FileSwitchWithoutFile_IsReportedAsMissingArgument()
        Dim Result = _Place.LicenseCommand("-f")
        Assert.Equal(1, Result.ExitCode)
        Assert.Contains("ERROR: Missing argument: -f, --filename <Path to license file>", Result.Output)
    End Sub

    <Fact>
    Public Sub Help_ShowsTheSwitches()
        Dim Result = _Place.LicenseCommand("-?")
        Assert.Equal(0, Result.ExitCode)
        Assert.Contains("-g, --global <global preferences path>", Result.Output)
        Assert.Contains("-o, --off <switch off tool>", Result.Output)
    End Sub

    <Fact>
    Public Sub FileThatIsNoLicence_IsRefused()
        Dim LicFile As String = Path.Combine(_Place.Root, "not-a-licence.lic")
        File.WriteAllLines(LicFile, {"; comment", "This is just a text", "7:TstLic:Test tool TstLic"})
        Dim Result = _Place.LicenseCommand("-f", LicFile, "-v")
        Assert.Equal(4, Result.ExitCode)
        Assert.Contains("Wrong license file:", Result.Output)
        Assert.Contains("This is no valid license file: " & LicFile, Result.Output)
        ' Without "Licenses stored", the refused file stored nothing.
        Assert.DoesNotContain("Licenses stored", Result.Output)
    End Sub

    <Fact>
    Public Sub MissingLicenceFile_IsInvalidLicenseFile()
        Dim Result = _Place.LicenseCommand("--filename", Path.Combine(_Place.Root, "missing.lic"))
        Assert.Equal(3, Result.ExitCode)
        Assert.Contains("License file not found", Result.Output)
    End Sub

    <Fact>
    Public Sub GlobalPathThatDoesNotExist_IsInvalidGlobalPath()
        Dim Result = _Place.LicenseCommand("-g", Path.Combine(_Place.Root, "no-such-folder"))
        Assert.Equal(7, Result.ExitCode)
        Assert.Contains("Global preference path not found!!", Result.Output)
    End Sub

    <Fact>
    Public Sub Query_WithoutLicences_ListsNone()
        Dim Result = _Place.LicenseCommand("-q", "-v")
        Assert.Equal(0, Result.ExitCode)
        Assert.Contains("installed Solid Edge Version: 226", Result.Output)
        ' Two tools match the two DLLs the fixture copied with MakeAddinFolder.
        Assert.Contains("Found 2 SE Tools", Result.Output)
        Assert.Contains("No licenses installed", Result.Output)
    End Sub

End Class

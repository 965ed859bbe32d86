Imports System.Diagnostics
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports Microsoft.Win32
Imports Licensing
Imports ToolsAddin
Imports VALRETIA.Framework.Text

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The add-in loaded as Solid Edge loads it: the stand-in host program (SEHost.exe) in a folder laid
''' out like out/, with a Tools folder holding the free tool LngSw and a tool that needs a licence.
''' No licence is on the machine.
''' </summary>
Public Class AddinHostTests

    ''' <summary>
    ''' A smaller draft with only the EN and DE language layers, enough for the host to start the
    ''' language command.
    ''' </summary>
    Private Const DRAFT As String =
"<?xml version=""1.0"" encoding=""utf-8""?>
<DraftDocument>
  <Section Type=""igWorkingSection"">
    <Sheet Name=""Sheet1"" Key=""S1"">
      <Layer Name=""Default"" Show=""true"" />
      <Layer Name=""EN"" Show=""true"" />
      <Layer Name=""DE"" Show=""false"" />
    </Sheet>
  </Section>
</DraftDocument>
"

    Private Shared Function RunHost(dir As String, ParamArray args() As String) As String
        ' Runs SEHost.exe under mono in dir, wrapping each argument in quotes.
        Dim psi As New ProcessStartInfo("mono", "SEHost.exe " & String.Join(" ", args.Select(Function(a) """" & a & """"))) With {
            .WorkingDirectory = dir, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        ' MONO_IOMAP lets Mono resolve Windows-style paths. LD_LIBRARY_PATH makes native libraries
        ' copied into dir findable. The config home keeps options inside the test folder.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        psi.EnvironmentVariables("LD_LIBRARY_PATH") = dir
        psi.EnvironmentVariables("XDG_CONFIG_HOME") = Path.Combine(dir, "config")
        Dim output As New Text.StringBuilder
        Using p As Process = Process.Start(psi)
            ' The output and error handlers run on other threads, so both append to one builder
            ' under a lock. Their lines interleave in arrival order.
            AddHandler p.OutputDataReceived, Sub(s, e) If e.Data IsNot Nothing Then SyncLock output : output.AppendLine(e.Data) : End SyncLock
            AddHandler p.ErrorDataReceived, Sub(s, e) If e.Data IsNot Nothing Then SyncLock output : output.AppendLine(e.Data) : End SyncLock
            p.BeginOutputReadLine()
            p.BeginErrorReadLine()
            ' After two minutes the host is killed, and the collected output is put in the
            ' exception.
            If Not p.WaitForExit(120000) Then
                p.Kill()
                Throw New TimeoutException("the host did not end (a modal window open?):" & vbLf & output.ToString)
            End If
            ' The wait without a timeout also waits until the asynchronous output handlers have
            ' finished, so no late lines are lost.
            p.WaitForExit()
        End Using
        Return output.ToString
    End Function

    <Fact>
    Public Sub Load_FreeToolGetsItsButton_LicensedToolStaysOff_ButtonReachesStartCommand()
        ' The folder holds both tools. With no licence present, only the free one should get a
        ' button.
        Dim dir As String = MakeAddinFolder(FREE_TOOL_DLL, LICENSED_TOOL_DLL)
        Try
            Using reg As New RegistryPlaces, web As New LocalServer
                ' Every base URL points at the local web server.
                reg.PointBaseUrlsAt(web.BaseURL)
                ' the host's StartupPage key lies below the key Solid Edge's setup makes
                reg.EnsureUserKey("Software\Siemens\Solid Edge\Version 226")
                ' The host writes this value itself, so the test only removes it at the end.
                reg.DeleteAtEnd("HKEY_CURRENT_USER\Software\Siemens\Solid Edge\Version 226\StartupPage\CurrentLinks", "VALRETIA SE Tools")
                ' Adds a ToolsAddin section whose CompanyHomeURL3 points at the local server's
                ' /home. This is the value later expected in the registry.
                File.AppendAllText(Path.Combine(dir, "Languages", "SEToolsAddin_lan_en-US.txt"),
                                   vbLf & "[ToolsAddin]" & vbLf & "CompanyHomeURL3=" & web.BaseURL & "/home" & vbLf)
                Dim dft As String = Path.Combine(dir, "Lang.dft")
                File.WriteAllText(dft, DRAFT)

                Dim output As String = RunHost(dir, "--open", dft, "--buttons", "--command", "Language", "--wait", "1000", "--done", "--quit")

                ' the free tool's one button in the draft environment, nothing of the licensed tool
                Assert.Contains("Buttons of environment Detail: 1", output)
                Assert.Matches("10000 \[Draft\] Language", output)
                Assert.DoesNotContain("VALRETIA Macros", output)
                ' The licensed tool's disabling shows up only in the add-in log, not in the host
                ' output.
                Assert.Contains("MacRun is disabled", File.ReadAllText(Path.Combine(dir, "Logs", "SEToolsAddin.log")))
                ' the button reaches LngSw's StartCommand with the draft: it creates and starts its command
                Assert.Matches("OnCommand 10000\s+\[SE\] CreateCommand\(2\)\s+\[SE\] Command started", output)
                Assert.Contains("OnDisconnection", output)
                ' start-page link: the company link on the base URL, under the host's StartupPage key
                Assert.Equal(web.BaseURL & "/home", Registry.GetValue("HKEY_CURRENT_USER\Software\Siemens\Solid Edge\Version 226\StartupPage\CurrentLinks", "VALRETIA SE Tools", Nothing))
            End Using
        Finally
            ' The folder is kept when KEEP_TEST_FOLDERS is set.
            RemoveFolder(dir)
        End Try
    End Sub

End Class

''' <summary>
''' The session notices the add-in shows on the first visible environment, decided by its own code
''' (VALRETIAAddin.ShowLicenseTimeLeft / ShowGlobalWarnings) on the loader of a Tools folder.
''' </summary>
Public Class NoticeTests
    Implements IDisposable

    ''' <summary>
    ''' Only the licensed tool is in this folder's Tools.
    ''' </summary>
    Private ReadOnly _Dir As String = MakeAddinFolder(LICENSED_TOOL_DLL)
    Private ReadOnly _Reg As New RegistryPlaces
    Private ReadOnly _Web As New LocalServer
    Private ReadOnly _OldConfigHome As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")

    ''' <summary>
    ''' These tests load the tools in this process, so the base URLs and config home are set here
    ''' rather than for a child process.
    ''' </summary>
    Public Sub New()
        _Reg.PointBaseUrlsAt(_Web.BaseURL)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(_Dir, "config"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Cleanup restores the environment, stops the server, puts back the registry values and
        ' then removes the folder.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _OldConfigHome)
        _Web.Dispose()
        _Reg.Dispose()
        RemoveFolder(_Dir)
    End Sub

    ''' <summary>
    ''' MyAddinTools and MyNLS are reached through the type name, so each call replaces what an
    ''' earlier test left there. Both are set before LoadSETools runs.
    ''' </summary>
    Private Function LoadTools() As SEAddinTools
        Dim tools As New SEAddinTools(Path.Combine(_Dir, "Tools"), False)
        SECommands.MyAddinTools = tools
        SECommands.MyNLS = New NLS("SEToolsAddin", "en-US", Path.Combine(_Dir, "Languages"))
        tools.LoadSETools()
        Return tools
    End Function

    Private Shared Function Notices(methodName As String) As List(Of String)
        Dim addin As New VALRETIAAddin
        ' Calls a non-public instance method by name on a new VALRETIAAddin and returns the texts
        ' of the message boxes it opened. A wrong name makes GetMethod return Nothing, and Invoke
        ' then throws.
        Dim m As MethodInfo = GetType(VALRETIAAddin).GetMethod(methodName, BindingFlags.Instance Or BindingFlags.NonPublic)
        Return CaptureMessageBoxes(Sub() m.Invoke(addin, Nothing))
    End Function

    ''' <summary>A licence source without any valid licence, of a given type and end date.</summary>
    Private Class NoValidLicence
        Implements ILicenseProviderReader
        Private ReadOnly _Type As ILicenseProviderReader.ELicenseType
        ''' <summary>
        ''' Both LicenseEnd and GetDaysToLicenseEnd use this value, so they agree. For example, 3
        ''' gives an end date three days from today and a count of 3.
        ''' </summary>
        Private ReadOnly _DaysLeft As Integer
        Friend Sub New(type As ILicenseProviderReader.ELicenseType, daysLeft As Integer)
            _Type = type
            _DaysLeft = daysLeft
        End Sub
        Public ReadOnly Property LicenseProviderType As ILicenseProviderReader.ELicenseProviderType Implements ILicenseProviderReader.LicenseProviderType
            Get
                Return ILicenseProviderReader.ELicenseProviderType.Registry
            End Get
        End Property
        Public ReadOnly Property LicenseType As ILicenseProviderReader.ELicenseType Implements ILicenseProviderReader.LicenseType
            Get
                Return _Type
            End Get
        End Property
        Public ReadOnly Property LicenseProductVersion As Version Implements ILicenseProviderReader.LicenseProductVersion
            Get
                Return New Version(226, 0)
            End Get
        End Property
        Public ReadOnly Property HasValidLicenses As Boolean Implements ILicenseProviderReader.HasValidLicenses
            Get
                ' The source never reports a valid licence, whatever type it claims.
                Return False
            End Get
        End Property
        Public ReadOnly Property LicenseErrorText As String Implements ILicenseProviderReader.LicenseErrorText
            Get
                Return "no licence"
            End Get
        End Property
        Public ReadOnly Property LicenseStart As Date Implements ILicenseProviderReader.LicenseStart
            Get
                Return Date.Today.AddDays(-30)
            End Get
        End Property
        Public ReadOnly Property LicenseEnd As Date Implements ILicenseProviderReader.LicenseEnd
            Get
                Return Date.Today.AddDays(_DaysLeft)
            End Get
        End Property
        Public ReadOnly Property LicenseInfos As List(Of ToolLicenseInfo) Implements ILicenseProviderReader.LicenseInfos
            Get
                Return New List(Of ToolLicenseInfo)
            End Get
        End Property
        Public ReadOnly Property LicenseNames As String() Implements ILicenseProviderReader.LicenseNames
            Get
                Return New String() {}
            End Get
        End Property
        Public ReadOnly Property LicenseToolsCount As Integer Implements ILicenseProviderReader.LicenseToolsCount
            Get
                Return 0
            End Get
        End Property
        Public ReadOnly Property LicenseCount As Integer Implements ILicenseProviderReader.LicenseCount
            Get
                Return 0
            End Get
        End Property
        Public Function GetDaysToLicenseEnd(today As Date) As Integer Implements ILicenseProviderReader.GetDaysToLicenseEnd
            ' The date passed in is ignored.
            Return _DaysLeft
        End Function
        Public Function RequestLicense(toolIndex As Integer, toolShortName As String, ToolUID As String, version As Version) As ILicenseProvider.ELicenseStatus Implements ILicenseProviderReader.RequestLicense
            ' Every request is refused, so no tool gets a licence.
            Return ILicenseProvider.ELicenseStatus.LicenseInvalid
        End Function
        Public Sub ReturnLicense(toolUid As String) Implements ILicenseProviderReader.ReturnLicense
        End Sub
    End Class

    <Fact>
    Public Sub NoLicence_ToolsNeedingOneAndNoneEnabled_InvalidLicenceNotice()
        Dim tools = LoadTools()
        ' Reads licences from the registry for this SE version. No licence is on the machine.
        tools.AssignToolLicenses(New ToolLicenseProvider(New LicenseRegistryReader(tools.SEVersion), Nothing, New Version(tools.SEMainVersion, 0)))
        tools.IntializeTools(New SEStandIn.Application, Nothing, True, SECommands.MyNLS)
        Assert.False(tools.AnyToolEnabled)

        Dim texts = Notices("ShowLicenseTimeLeft")

        ' Exactly one notice appears.
        Assert.Single(texts)
        Assert.StartsWith("Invalid License", texts(0))
    End Sub

    <Theory>
    <InlineData(0, True)>
    <InlineData(3, False)>
    Public Sub DemoLicenceType_ExpiredWhenNoDaysLeft(daysLeft As Integer, expectExpired As Boolean)
        Dim tools = LoadTools()
        ' A demo-type source with the theory's days left and no valid licence.
        tools.AssignToolLicenses(New ToolLicenseProvider(New NoValidLicence(ILicenseProviderReader.ELicenseType.Demo, daysLeft), Nothing, New Version(tools.SEMainVersion, 0)))
        tools.IntializeTools(New SEStandIn.Application, Nothing, True, SECommands.MyNLS)
        ' the licence source grants nothing: the licensed tool stays off
        Assert.False(tools.Values(0).IsLicensed)

        Dim texts = Notices("ShowLicenseTimeLeft")

        If expectExpired Then
            ' 0 days left gives exactly this one notice.
            Assert.Equal({"License period expired"}, texts.ToArray)
        Else
            ' without valid licences the warning threshold is 0, so days left give no notice
            Assert.Empty(texts)
        End If
    End Sub

    <Theory>
    <InlineData(30, True)>
    <InlineData(23, False)>
    Public Sub GlobalPathOffline_NoticeAfterMoreThan23Hours(hoursOffline As Integer, expectNotice As Boolean)
        Const MACHINE_KEY As String = "HKEY_LOCAL_MACHINE\Software\TeldaVio\SE Tools\Version 226"
        Const USER_KEY As String = "HKEY_CURRENT_USER\Software\TeldaVio\SE Tools\Version 226"
        ' a network folder that cannot be reached, last copied hoursOffline ago
        _Reg.SetValue(MACHINE_KEY, "GlobalPreferencesPath", "\\nohost\share\prefs")
        ' The last sync date is written with the current culture's date format, 30 or 23 hours
        ' back.
        _Reg.SetValue(USER_KEY, "GlobalsLastSyncDate", Now.AddHours(-hoursOffline).ToString)
        ' The code under test writes GlobalsOffline, so its present value is saved for restoring.
        _Reg.Remember(USER_KEY, "GlobalsOffline")
        Dim tools = LoadTools()
        ' The unreachable network path has to count as offline for the notice logic to apply.
        Assert.True(tools.GlobalPathInfos.PathIsOffline)

        Dim texts = Notices("ShowGlobalWarnings")

        If expectNotice Then
            Assert.Single(texts)
            Assert.Contains("offline", texts(0))
            Assert.Contains("\\nohost\share\prefs", texts(0))
            ' The notice names the hours offline. At 23 hours there is none, so the limit lies
            ' above 23.
            Assert.Contains("30 hours", texts(0))
        Else
            Assert.Empty(texts)
        End If
    End Sub

End Class

''' <summary>
''' The ribbon slots of groups and commands: a requested key that is taken moves up to the next free one.
''' </summary>
Public Class CommandDataTests

    <Fact>
    Public Sub KeysTakenUpTo101_NewGroupAndCommandAsking100_GetFreeKey102()
        ' Groups must exist before AddGroupByKey is used.
        Dim env As New EnvironmentInfo With {.Groups = New SortedList(Of Integer, GroupInfo)}
        env.AddGroupByKey(100, "A")
        env.AddGroupByKey(101, "B")
        ' Keys 100 and 101 are taken, so a request for 100 moves up to 102, the first free key.
        Assert.Equal(102, env.AddGroupByKey(100, "C"))

        Dim group As New GroupInfo("A", 100)
        group.AddCommandByKey(100, 1, 0)
        group.AddCommandByKey(101, 1, 1)
        ' Commands follow the same rule within a group: the third request for 100 gets 102.
        Assert.Equal(102, group.AddCommandByKey(100, 1, 2))
    End Sub

End Class

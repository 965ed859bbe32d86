Imports VALRETIATool.VALRETIAToolInterfaces1

''' <summary>
''' The macro tool behind the licence check: created and initialized as the add-in does
''' (InitializeToolEx with the stand-in application and a global preferences folder holding a
''' MacRun.xml and the MacRun language file); the commands it then gives the host are checked.
''' </summary>
Public Class MacroToolTests
    Implements IDisposable

    ''' <summary>
    ''' Environment keys for GetEnvironmentCommands. The assertions tie DRAFT to the SEDraft line,
    ''' PART to SEPart and ASSEMBLY to SEAssembly.
    ''' </summary>
    Private Const DRAFT As String = "{08244193-B78D-11D2-9216-00C04F79BE98}"
    Private Const PART As String = "{26618396-09D6-11d1-BA07-080036230602}"
    Private Const ASSEMBLY As String = "{26618395-09D6-11d1-BA07-080036230602}"
    Private ReadOnly _Dir As String
    Private ReadOnly _Program As String

    ''' <summary>
    ''' _Dir acts as the global preferences folder: it holds Languages with the en-US MacRun file
    ''' copied from beside the test assembly. XDG_CONFIG_HOME also points there.
    ''' </summary>
    Public Sub New()
        _Dir = Path.Combine(Path.GetTempPath(), "MacroToolTests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(_Dir, "Languages"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _Dir)
        Dim Here As String = Path.GetDirectoryName(GetType(MacroToolTests).Assembly.Location)
        File.Copy(Path.Combine(Here, "Languages", "MacRun_lan_en-US.txt"), Path.Combine(_Dir, "Languages", "MacRun_lan_en-US.txt"))
        ' the shipped file has Cmd1 only: the texts of a link (Cmd2) and a missing program (Cmd3)
        File.AppendAllText(Path.Combine(_Dir, "Languages", "MacRun_lan_en-US.txt"), String.Join(vbLf, {"",
            "[Cmd2]", "CmdText=Web page", "CmdToolTip=Opens a web page", "CmdStatusText=Opens a link", "CmdGroup=VALRETIA Macros", "CmdIcon=MacRun.png", "CmdStyle=0",
            "[Cmd3]", "CmdText=Not installed", "CmdToolTip=A missing program", "CmdStatusText=Starts a program that is missing", "CmdGroup=VALRETIA Macros", "CmdIcon=MacRun.png", "CmdStyle=0", ""}))
        ' An existing file, so commands that point at it count as installed and are enabled.
        _Program = Path.Combine(_Dir, "report.sh")
        File.WriteAllText(_Program, "#!/bin/sh" & vbLf)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The variable is cleared rather than restored. Errors from deleting the folder are
        ' ignored.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Nothing)
        Try
            Directory.Delete(_Dir, True)
        Catch
        End Try
    End Sub

    Private Sub WritePreferences(ids As String(), macros As String(), envs As String())
        ' Writes three lists of equal length that pair up by position: entry i of ids, macros and
        ' envs belongs to one command. Each env entry is an environment name followed by command
        ' ids. Escape keeps characters such as & or < in a target valid inside the XML.
        Dim List = Function(name As String, items As String()) "<" & name & "><ArrayOfString>" & String.Concat(items.Select(Function(s) "<string>" & Security.SecurityElement.Escape(s) & "</string>")) & "</ArrayOfString></" & name & ">"
        File.WriteAllText(Path.Combine(_Dir, "MacRun.xml"), "<?xml version=""1.0"" encoding=""utf-8""?><MacRun><ToolGlobalProperties>" &
                          List("ListCommandID", ids) & List("ListCommandMacros", macros) & List("ListCommandEnv", envs) & "</ToolGlobalProperties></MacRun>")
    End Sub

    Private Function Initialized() As IPBUTool
        Dim Tool As IPBUTool = New VALRETIA.SETool.MacroTool.VALRETIATool
        ' Fails the test unless initialization from _Dir succeeds.
        Assert.True(Tool.InitializeToolEx("en-US", CObj(New SEStandIn.Application), _Dir))
        Return Tool
    End Function

    <Fact>
    Public Sub ConfiguredCommandsGetTextsEnvironmentsAndState()
        ' "program;-v" splits into program and argument, which appear as the last two lines of the
        ' status text. The id order in an env line sets the order of the returned indexes:
        ' "SEAssembly,Cmd3,Cmd1" gives {2, 0}.
        WritePreferences({"Cmd1", "Cmd2", "Cmd3"}, {_Program & ";-v", "https://www.example.org/", "/opt/none/Missing.exe"},
                         {"SEDraft,Cmd1,Cmd2,Cmd3", "SEPart,Cmd2", "SEAssembly,Cmd3,Cmd1", "SEUnknown,Cmd1"})
        Dim Tool = Initialized()
        Assert.Equal(3, Tool.GetCommandCount())
        ' "Message" comes from the shipped Cmd1 section. The other two texts come from the
        ' sections the constructor appended.
        Assert.Equal({"Message", "Web page", "Not installed"}, Enumerable.Range(0, 3).Select(Function(i) Tool.GetCommandText(CShort(i))))
        Assert.Equal("Shows a message window (xmessage)", Tool.GetCommandDescription(0))
        Assert.Equal("VALRETIA Macros", Tool.GetCommandGroup(1))
        ' the command text the host gets carries the target: status, tooltip, program, argument
        Assert.Equal("Starts the program xmessage" & vbLf & "Shows a message window (xmessage)" & vbLf & _Program & vbLf & "-v", Tool.GetCommandStatusBar(0))
        Assert.EndsWith(vbLf & "https://www.example.org/", Tool.GetCommandStatusBar(1))
        Assert.Equal(CInt(CommandEnable.Enable), Tool.GetUpdatedUICommand(0))
        Assert.Equal(CInt(CommandEnable.Enable), Tool.GetUpdatedUICommand(1))
        ' a missing program is disabled and names the configured target
        Assert.Equal(CInt(CommandEnable.Disable), Tool.GetUpdatedUICommand(2))
        Assert.Equal("Starts a program that is missing (Err:/opt/none/Missing.exe)", Tool.GetCommandStatusBar(2))
        Assert.Equal({0, 1, 2}, Tool.GetEnvironmentCommands(DRAFT))
        ' The lookup ignores letter case, since the upper-cased key still finds the SEPart entry.
        Assert.Equal({1}, Tool.GetEnvironmentCommands(PART.ToUpper))
        Assert.Equal({2, 0}, Tool.GetEnvironmentCommands(ASSEMBLY))
        ' A key with no configured environment returns Nothing, not an empty array.
        Assert.Null(Tool.GetEnvironmentCommands("{26618398-09D6-11D1-BA07-080036230602}"))
        Assert.True(Tool.TerminateTool())
    End Sub

    <Fact>
    Public Sub AnEmptyIdKeepsTheLaterCommandsOnTheirOwnPlaces()
        ' The empty id still takes slot 1. Its text is Nothing and it is disabled. Cmd3 keeps
        ' index 2 and its own target, and the SEDraft line gives {0, 2}.
        WritePreferences({"Cmd1", "", "Cmd3"}, {_Program, "https://www.example.org/", "/opt/none/Missing.exe"}, {"SEDraft,Cmd1,Cmd3"})
        Dim Tool = Initialized()
        Assert.Equal(3, Tool.GetCommandCount())
        Assert.Equal("Message", Tool.GetCommandText(0))
        Assert.Null(Tool.GetCommandText(1))
        Assert.Equal(CInt(CommandEnable.Disable), Tool.GetUpdatedUICommand(1))
        ' Cmd3 keeps its own texts and its own (missing) target at position 2
        Assert.Equal("Not installed", Tool.GetCommandText(2))
        Assert.Contains("(Err:/opt/none/Missing.exe)", Tool.GetCommandStatusBar(2))
        Assert.Equal(CInt(CommandEnable.Disable), Tool.GetUpdatedUICommand(2))
        Assert.Equal({0, 2}, Tool.GetEnvironmentCommands(DRAFT))
    End Sub

    <Fact>
    Public Sub AnIdWithoutTextsIsReportedAndFailsTheInitialization()
        WritePreferences({"Cmd1", "Cmd9"}, {_Program, _Program}, {"SEDraft,Cmd1,Cmd9"})
        ' The watcher reads and closes the error box so the test does not block on it.
        Using Boxes As New MessageBoxWatcher
            Dim Tool As IPBUTool = New VALRETIA.SETool.MacroTool.VALRETIATool
            Assert.False(Tool.InitializeToolEx("en-US", CObj(New SEStandIn.Application), _Dir))
            ' Cmd9 has no section in the language file, so initialization fails with that message.
            ' Cmd1, listed before it, already has its text.
            Assert.Contains("Key: Cmd9.CmdText not found", Boxes.Messages.FirstOrDefault())
            Assert.Equal("Message", Tool.GetCommandText(0))
        End Using
    End Sub

    <Fact>
    Public Sub WithoutGlobalPreferencesFolderTheToolDoesNotInitialize()
        Dim Tool As IPBUTool = New VALRETIA.SETool.MacroTool.VALRETIATool
        ' An empty global preferences path makes initialization fail.
        Assert.False(Tool.InitializeToolEx("en-US", CObj(New SEStandIn.Application), ""))
    End Sub
End Class

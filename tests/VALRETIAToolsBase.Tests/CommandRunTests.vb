Imports VALRETIA.Framework.Text

' the tests show forms and share WindowsFormHelper's state: one at a time
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A command started through ToolCommandsBase and CommandHandler on the Solid Edge stand-in
''' application (no test mode: the stand-in's Command raises Activate, the mouse and Terminate).
''' </summary>
Public Class CommandRunTests
    Implements IDisposable

    Private ReadOnly _Dir As String = Path.Combine(Path.GetTempPath(), "toolsbase-tests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _App As New SEStandIn.Application
    Private ReadOnly _Behavior As New TestBehavior
    Private ReadOnly _Options As TestOptions

    Public Sub New()
        _Options = New TestOptions(Path.Combine(_Dir, "user"), "")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form))
            If TypeOf f Is TestDialog OrElse TypeOf f Is CommandBarForm Then f.Close()
        Next
        If Directory.Exists(_Dir) Then Directory.Delete(_Dir, True)
    End Sub

    Private Function StartTestCommand(ByVal ParamArray dialogTypes() As Type) As TestCommands
        Dim commands As New TestCommands(_Behavior, dialogTypes)
        commands.StartCommand(0, _App, New NLS(), _Options, False)
        Return commands
    End Function

    <Fact>
    Public Sub Activate_ReachesInitStep_AndShowsItsDialog()
        Dim commands = StartTestCommand(GetType(TestDialog))

        Assert.Equal(1, _Behavior.InitStepCalls)
        Assert.True(_Behavior.DialogVisibleInInitStep)
        Assert.Equal(New Integer() {1}, _Behavior.Steps.ToArray())
        Assert.NotNull(commands.CurrentCommand)
        Assert.True(commands.CurrentCommand.ActiveDialog.Form.Visible)
        Assert.Equal("Pick an element", _App.StatusBar)
    End Sub

    <Fact>
    Public Sub MouseClick_ReachesMouseClickFunction_AndEndsTheCommand()
        Dim commands = StartTestCommand(GetType(TestDialog))

        ' a person picks an element: the running command's mouse gets Down, Up and Click
        _App.RunningCommand.MouseObject.RaisePick(1, 0, 1.5, 2.5, 0, Nothing, "Dimension 1")

        Assert.Single(_Behavior.Clicks)
        Assert.Equal(String.Format("1 {0} {1} {2} Dimension 1", 1.5, 2.5, 0.0), _Behavior.Clicks(0))
        ' FunctionPerformed ends the command: the behaviour got its closing step 0
        Assert.Null(commands.CurrentCommand)
        Assert.Equal(0, _Behavior.Steps(_Behavior.Steps.Count - 1))
        Assert.Equal("", _App.StatusBar)
    End Sub

    <Fact>
    Public Sub Terminate_SavesTheUserOptions()
        Dim commands = StartTestCommand(GetType(TestDialog))

        commands.TerminateCommand()

        Assert.Null(commands.CurrentCommand)
        Dim readBack As New TestOptions(Path.Combine(_Dir, "user"), "")
        Assert.Equal(123, readBack.PrivateConfig.ToolForm1Left)
        Assert.Equal(45, readBack.PrivateConfig.ToolForm1Top)
    End Sub

    <Fact>
    Public Sub FailedStart_IsNotLeftStarted_AndTheNextStartRuns()
        _Behavior.ThrowInInitCommandBar = True
        Dim commands As New TestCommands(_Behavior, GetType(TestDialog))
        commands.CommandDefinitions(0).DoCommandBar = True

        commands.StartCommand(0, _App, New NLS(), _Options, False)
        Assert.Null(commands.CurrentCommand)
        Assert.Equal(0, _Behavior.InitStepCalls)

        _Behavior.ThrowInInitCommandBar = False
        commands.StartCommand(0, _App, New NLS(), _Options, False)
        Assert.NotNull(commands.CurrentCommand)
        Assert.Equal(1, _Behavior.InitStepCalls)
    End Sub

    <Fact>
    Public Sub DialogThatCannotBeCreated_DoesNotShiftTheIndexOfTheNextDialog()
        Dim commands = StartTestCommand(GetType(String), GetType(TestDialog))

        Assert.Equal(New Integer() {0}, _Behavior.InitDialogIndexes.ToArray())
        Assert.IsType(Of TestDialog)(_Behavior.InitDialogForms(0))
        Assert.True(commands.CurrentCommand.ActiveDialog.Form.Visible)
    End Sub

    <Fact>
    Public Sub CommandBarCommand_ShowsItsBar_AndTerminateSavesTheBarPosition()
        _Behavior.ShowDialogInInitStep = False
        Dim commands As New TestCommands(_Behavior)
        commands.CommandDefinitions(0).DoDialog = False
        commands.CommandDefinitions(0).DoCommandBar = True

        commands.StartCommand(0, _App, New NLS(), _Options, False)
        Dim bar As CommandBar = commands.CurrentCommand.CommandBar
        Assert.True(bar.Visible)
        Assert.Equal("Apply", CType(bar.Groups(0).Elements(0), CommandBarButton).DisplayText)

        commands.TerminateCommand()

        Assert.False(bar.Visible)
        Dim readBack As New TestOptions(Path.Combine(_Dir, "user"), "")
        Assert.Equal(120, readBack.CommonCommandBarConfig.TBTop)
    End Sub

    <Fact>
    Public Sub Idle_WithNoActiveDialog_KeepsTheCommandRunning()
        _Behavior.ShowDialogInInitStep = False
        Dim commands = StartTestCommand(GetType(TestDialog))
        Assert.Null(commands.CurrentCommand.ActiveDialog)

        _App.DoIdle()

        Assert.NotNull(commands.CurrentCommand)
    End Sub

End Class

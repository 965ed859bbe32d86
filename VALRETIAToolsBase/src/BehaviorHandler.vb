''' <summary>
''' Step machine of a running command. Step 0 is idle; the behaviour's SwitchFunction does the work of
''' each step.
''' </summary>
Public Class BehaviorHandler

    ''' <summary>
    ''' Requested step change: Abort and Stop go to step 0, NextStep to the next step.
    ''' </summary>
    Public Enum ESwitchTransition
        Abort
        NextStep
        [Stop]
    End Enum

    ''' <summary>
    ''' Result of a behaviour function. 0 (Continue) keeps the command running; for the mouse and
    ''' key functions any other value except NotImplemented ends it.
    ''' </summary>
    Public Enum EStateResult
        [Continue] = 0
        NotImplemented
        Terminate
        FunctionPerformed
    End Enum

    Private _Parent As CommandHandler
    Private _ToolCmdBehavior As StandardCommandBehavior
    Private _CurrentStep As Integer = 0
    Private _IsInitialized As Boolean = False
    Private _IsActive As Boolean = False
    Private _UserPrompt As String = ""
    Private _ExtraPrompt As String = ""

    ''' <summary>
    ''' The behaviour is taken from the command definition at once, because the dialogs are
    ''' initialized through it before the command is activated.
    ''' </summary>
    Public Sub New(ByVal parent As CommandHandler)
        _Parent = parent
        _ToolCmdBehavior = parent.CmdDefinition.Behavior
        If _ToolCmdBehavior Is Nothing Then _ToolCmdBehavior = New StandardCommandBehavior
    End Sub

    Public ReadOnly Property Parent() As CommandHandler
        Get
            Return _Parent
        End Get
    End Property

    Public ReadOnly Property ToolCommandBehavior() As StandardCommandBehavior
        Get
            Return _ToolCmdBehavior
        End Get
    End Property

    ''' <summary>
    ''' True while the step sequence runs.
    ''' </summary>
    Public ReadOnly Property IsActive() As Boolean
        Get
            Return _IsActive
        End Get
    End Property

    Public ReadOnly Property CurrentStep() As Integer
        Get
            Return _CurrentStep
        End Get
    End Property

    ''' <summary>
    ''' The prompt for the status bar, led by ExtraPrompt when that is set.
    ''' </summary>
    Public Property UserPrompt() As String
        Get
            If _ExtraPrompt = "" Then Return _UserPrompt
            Return _ExtraPrompt & " " & _UserPrompt
        End Get
        Set(ByVal value As String)
            _UserPrompt = value
        End Set
    End Property

    Public Property ExtraPrompt() As String
        Get
            Return _ExtraPrompt
        End Get
        Set(ByVal value As String)
            _ExtraPrompt = value
        End Set
    End Property

    ''' <summary>
    ''' Lets a step hide the active dialog without that counting as a deactivation.
    ''' </summary>
    Public Property FormHiddenBySteps As Boolean = False

    ''' <summary>
    ''' Starts the step sequence with the behaviour's InitStep. A result other than Continue or
    ''' FunctionPerformed, or a step that ends the sequence, leaves the handler inactive. Once
    ''' initialized, a later call only makes it active again.
    ''' </summary>
    Public Sub DoInit()
        If _IsInitialized Then
            _IsActive = True
            Return
        End If
        _CurrentStep = 0
        FormHiddenBySteps = False
        _IsActive = True
        Dim r As EStateResult = _ToolCmdBehavior.InitStep(Me)
        If _IsActive AndAlso (r = EStateResult.Continue Or r = EStateResult.FunctionPerformed) Then
            _IsInitialized = True
        Else
            _IsActive = False
            _IsInitialized = False
            _CurrentStep = 0
        End If
    End Sub

    ''' <summary>
    ''' Makes the dialog the active one, shown unless a step hides it.
    ''' </summary>
    Public Sub ActivateDialog(ByVal DialogIndex As Integer)
        _Parent.ActivateDialog(DialogIndex, Not FormHiddenBySteps)
    End Sub

    ''' <summary>
    ''' NextStep goes to NewStep when that is above 0, else to the step after the current one;
    ''' Abort and Stop go to step 0, which gives the behaviour a closing call and ends the
    ''' sequence. A step whose function returns Terminate ends the command.
    ''' </summary>
    Public Function SwitchState(ByVal Transition As ESwitchTransition, Optional ByVal NewStep As Integer = 0) As EStateResult
        If Transition = ESwitchTransition.NextStep Then
            Return DoTransition(If(NewStep > 0, NewStep, _CurrentStep + 1))
        End If
        Return DoTransition(0)
    End Function

    Private Function DoTransition(ByVal NewStep As Integer) As EStateResult
        If Not _IsActive Then Return EStateResult.Continue

        If NewStep = 0 Then
            ' closing call, then the sequence ends
            Dim closing As EStateResult = EStateResult.Continue
            If _CurrentStep > 0 Then
                Dim ignored As Integer = 0
                closing = _ToolCmdBehavior.SwitchFunction(Me, 0, ignored)
            End If
            EndSequence()
            Return closing
        End If

        ' a step may redirect once to another step through SwitchToStep
        Dim switchToStep As Integer = 0
        Dim r As EStateResult = _ToolCmdBehavior.SwitchFunction(Me, NewStep, switchToStep)
        _CurrentStep = NewStep
        If r <> EStateResult.Terminate AndAlso switchToStep > 0 Then
            Dim ignored As Integer = 0
            r = _ToolCmdBehavior.SwitchFunction(Me, switchToStep, ignored)
            _CurrentStep = switchToStep
        End If

        If r = EStateResult.Terminate Then
            EndSequence()
            If _Parent.IsStarted Then _Parent.TerminateCommand()
        ElseIf _Parent.CmdDefinition.DoDialog Or _Parent.CmdDefinition.DoCommandBar Then
            _Parent.FormSwitchDisplay(Not FormHiddenBySteps)
        End If
        Return r
    End Function

    ''' <summary>
    ''' Back to step 0, inactive; the command's forms are hidden.
    ''' </summary>
    Private Sub EndSequence()
        _CurrentStep = 0
        _IsActive = False
        _IsInitialized = False
        If _Parent.CmdDefinition.DoDialog Or _Parent.CmdDefinition.DoCommandBar Then _Parent.FormSwitchDisplay(False)
    End Sub

End Class

''' <summary>
''' Step machine of a command (used by SECommand and
''' ToolComand_ExportERP, after LngSw's BehaviorHandler). The tool's step function
''' (DelSwitchFunction) does the work of each step and tells whether the command goes on.
''' </summary>
Friend Class CmdStepController

    Public Enum EStateResult
        [Continue]
        Abort
    End Enum

    Public Enum ESwitchTransition
        Abort
        NextStep
        GotoStep
    End Enum

    ''' <summary>(controller, new step, additional status text) -> go on or abort</summary>
    Public Delegate Function SwitchFunction(ByVal StepController As CmdStepController, ByVal NewStep As Integer, ByVal AddStatusMessage As String) As EStateResult

    Public Property DelSwitchFunction As SwitchFunction
    Public Property UserPrompt As String = ""

    Private _CurrentStep As Integer = 0
    Private _IsActive As Boolean = False
    Private _Command As CommandInfo

    Public ReadOnly Property IsActive As Boolean
        Get
            Return _IsActive
        End Get
    End Property

    Public ReadOnly Property CurrentStep As Integer
        Get
            Return _CurrentStep
        End Get
    End Property

    Public ReadOnly Property Command As CommandInfo
        Get
            Return _Command
        End Get
    End Property

    ''' <summary>
    ''' Starts the command at step 1. The command stays active while the step function answers
    ''' Continue.
    ''' </summary>
    Public Sub DoInit(ByVal cmd As CommandInfo)
        _Command = cmd
        _IsActive = True
        SwitchState(ESwitchTransition.GotoStep, 1)
    End Sub

    ''' <summary>Shows the prompt of the current step again after a deactivation.</summary>
    Public Sub DoReactivateFunction()
        If _IsActive Then ToolBase.SetStatusBar(VALRETIATool.SEApplication, UserPrompt)
    End Sub

    Public Sub DoDeactivateFunction()
    End Sub

    ''' <summary>
    ''' Abort resets the steps (step 0, inactive); the other transitions call the step function
    ''' with the new step.
    ''' </summary>
    Public Function SwitchState(ByVal transition As ESwitchTransition, ByVal NewStep As Integer) As EStateResult
        Select Case transition
            Case ESwitchTransition.Abort
                _CurrentStep = 0
                _IsActive = False
                Return EStateResult.Abort
            Case ESwitchTransition.NextStep
                NewStep = _CurrentStep + 1
        End Select
        _CurrentStep = NewStep
        Dim result As EStateResult = EStateResult.Abort
        If DelSwitchFunction IsNot Nothing Then result = DelSwitchFunction(Me, NewStep, "")
        If result <> EStateResult.Continue Then
            _CurrentStep = 0
            _IsActive = False
        End If
        Return result
    End Function

    ''' <summary>Escape aborts the command; other keys are passed over.</summary>
    Public Function DoStepKeyPress(ByRef KeyAscii As Short) As EStateResult
        If KeyAscii = 27 Then Return SwitchState(ESwitchTransition.Abort, 0)
        Return EStateResult.Continue
    End Function

    ''' <summary>A click goes to the next step.</summary>
    Public Function DoStepMouseClick(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double,
                                     ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object) As EStateResult
        If Not _IsActive Then Return EStateResult.Abort
        Return SwitchState(ESwitchTransition.NextStep, 0)
    End Function

End Class

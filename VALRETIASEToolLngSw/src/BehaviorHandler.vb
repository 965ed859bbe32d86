Friend Class BehaviorHandler

    Private Enum DefaultCommandStepStates
        STEP_Idle
        STEP_Active
    End Enum

    ' Generic switches for switch state
    Friend Enum SwitchTransition
        ''' <summary>
        ''' Stay runs SwitchFunction again for the current step. Abort requests step 0.
        ''' </summary>
        Stay
        Abort
        [Next]
        Previous
        Jump
    End Enum

    Friend Enum StateResult
        [Continue]
        Abort
        [Error]
        NotImplemented
    End Enum

    ''' <summary>
    ''' A handler always needs a parent command, so the parameterless constructor is private.
    ''' </summary>
    Private Sub New()
        ' Just to hide the ctor
    End Sub


    Friend Sub New(ByVal parent As CommandHandler)
        _Parent = parent
        _CmdDefinition = parent.CmdDefinition
    End Sub

#Region "Properties"


    ''' <summary>
    ''' Index into _StepStates. 0 is the idle state.
    ''' </summary>
    Private _CurrentState As Integer = 0

    Private _StepType As Type
    Private _Parent As CommandHandler = Nothing
    Private _CmdDefinition As CommandDefinition = Nothing
    Private _ToolCmdBehavior As CommandBehavior = Nothing

    ''' <summary>
    ''' Nothing until DoInit runs, so StepName and MaxStep need DoInit first.
    ''' </summary>
    Private _StepStates() As String

    Private _IsInitialized As Boolean = False
    Private _IsActive As Boolean = False
    Private _UserPrompt As String = ""
    Private _ExtraPrompt As String = ""

    ''' <summary>
    ''' Parent Command handler
    ''' </summary>
    ''' <value></value>
    Friend ReadOnly Property Parent() As CommandHandler
        Get
            Parent = _Parent
        End Get
    End Property

    ''' <summary>
    ''' Access the commands definitions
    ''' </summary>
    ''' <value></value>
    Friend ReadOnly Property CmdDefinition() As CommandDefinition
        Get
            CmdDefinition = _CmdDefinition
        End Get
    End Property

    ''' <summary>
    ''' Get the tool behavior or use default
    ''' </summary>
    ''' <value></value>
    Friend ReadOnly Property ToolCommandBehavior() As CommandBehavior
        Get
            ToolCommandBehavior = _ToolCmdBehavior
        End Get
    End Property

    ''' <summary>
    ''' return true if the controller has started
    ''' </summary>
    ''' <value></value>
    Friend ReadOnly Property IsActive() As Boolean
        Get
            IsActive = _IsActive
        End Get
    End Property

    ''' <summary>
    ''' Current step num
    ''' </summary>
    ''' <value></value>
    Friend ReadOnly Property CurrentStep() As Integer
        Get
            CurrentStep = _CurrentState
        End Get
    End Property

    ''' <summary>
    ''' Current step name
    ''' </summary>
    ''' <value></value>
    Friend ReadOnly Property CurrentStepName() As String
        Get
            CurrentStepName = System.Enum.GetName(_StepType, _CurrentState)
        End Get
    End Property

    ''' <summary>
    ''' Name of a state (this state is contained in the Enum)
    ''' </summary>
    ''' <value></value>
    Friend ReadOnly Property StepName(ByVal StepIndex As Integer) As String
        Get
            ' An index out of range gives "" instead of throwing.
            If StepIndex >= 0 And StepIndex < _StepStates.Count Then
                StepName = _StepStates(StepIndex)
            Else
                StepName = ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Set/read the user prompt, this is the prompt that would go
    ''' in the status toolbar.
    ''' </summary>
    ''' <value></value>
    Friend Property UserPrompt() As String
        Get

            ' Example: ExtraPrompt "Step 2:" with prompt "Pick text" gives "Step 2: Pick text".
            If ExtraPrompt = "" Then
                UserPrompt = _UserPrompt
            Else
                UserPrompt = ExtraPrompt & " " & _UserPrompt
            End If

        End Get
        Set(ByVal NewPrompt As String)
            _UserPrompt = NewPrompt
        End Set
    End Property

    ''' <summary>
    ''' Extra prompt to add at the beginning of each
    ''' </summary>
    ''' <value></value>
    Friend Property ExtraPrompt() As String
        Get
            ExtraPrompt = _ExtraPrompt
        End Get
        Set(ByVal Value As String)
            _ExtraPrompt = Value
        End Set
    End Property

    ''' <summary>
    ''' States maximum value
    ''' </summary>
    ''' <value></value>
    Friend ReadOnly Property MaxStep() As Integer
        Get
            ' This is the count of states, one past the highest step. With two states MaxStep is 2
            ' and the last step is 1.
            MaxStep = _StepStates.Count
        End Get
    End Property

    Private _FormHiddenBySteps As Boolean = False

    ''' <summary>
    ''' Allow a dialog to hide and unhide without triggering a deactivate event
    ''' </summary>
    ''' <value></value>
    Friend Property FormHiddenBySteps() As Boolean
        Get
            FormHiddenBySteps = _FormHiddenBySteps
        End Get
        Set(ByVal Value As Boolean)
            _FormHiddenBySteps = Value
        End Set
    End Property

#End Region

#Region "Functions"

    ''' <summary>
    ''' Full setup runs only while not initialized. Later calls only set the handler active again
    ''' and keep the current step.
    ''' </summary>
    Friend Sub DoInit(ByVal CurrentCommand As CommandHandler)

        If _IsInitialized = False Then

            ' Receive the command handler reference
            _Parent = CurrentCommand

            ' get behavior object or provide default
            _ToolCmdBehavior = CurrentCommand.CmdDefinition.Behavior
            If _ToolCmdBehavior Is Nothing Then _ToolCmdBehavior = New StandardCommandBehavior

            'change the step type
            _StepType = _ToolCmdBehavior.StepStatesType

            ' prepare the state list
            FillStepList(_StepType)

            ' Init the dialogs management
            If _CmdDefinition.DoDialog Then
                ' Each full setup adds one new instance per dialog type to the command's Dialogs.
                For Each DialogsType As Type In _CmdDefinition.DialogTypes
                    ' do not put them in the definition object because
                    ' more commands may require the same dialogs.
                    CurrentCommand.Dialogs.Add(CType(Activator.CreateInstance(DialogsType), Form))
                Next
            End If

            ' The flag is cleared before InitStep, so the first step decides the form display
            ' again.
            FormHiddenBySteps = False

            ' Set flag that the behavior is active
            _IsActive = True

            ' Init now with the first
            If _ToolCmdBehavior.InitStep(Me) = StateResult.Continue Then
                ' If InitStep returns Continue but stays on step 0, the handler stays active but
                ' not initialized, so the next DoInit repeats the whole setup.
                If _CurrentState > 0 Then
                    ' The init step may activate dialog and switch to alternative steps
                    ' to compensate dialogs setup by the stop-to-set graphic mode steps.
                    ' In this case, at the end of the init step, the current step is other
                    ' than 0 (and also other than the init step), the final statuses of
                    ' current step and is active must be true (they may be already true)
                    _IsActive = True
                    _IsInitialized = True
                End If

            Else
                ' inititialization failed, do not start the behavior.
                _CurrentState = 0
                _IsInitialized = False
                _IsActive = False
            End If

        Else
            ' Reactivation does not call InitStep or create dialogs.
            _IsActive = True
        End If

    End Sub

    ''' <summary>
    ''' Request for state switch.
    ''' The current state is valid but switching can be waived, delayed using the events.
    ''' </summary>
    ''' <param name="NewState"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function SwitchState(ByVal Transition As SwitchTransition, Optional ByVal NewState As Integer = 0) As StateResult
        ' NewState is only read for Jump.
        Select Case Transition
            Case SwitchTransition.Stay
                SwitchState = DoTransition(_CurrentState)

            Case SwitchTransition.Abort
                SwitchState = DoTransition(0)

            Case SwitchTransition.Next
                SwitchState = DoTransition(_CurrentState + 1)

            Case SwitchTransition.Previous
                ' Previous from step 0 requests -1. DoTransition matches neither branch for a
                ' negative state, so the result is Continue and nothing changes.
                SwitchState = DoTransition(_CurrentState - 1)

            Case SwitchTransition.Jump
                SwitchState = DoTransition(NewState)

            Case Else
                SwitchState = StateResult.Error
        End Select
    End Function

    Friend Sub ActivateDialog(ByVal DialogIndex As Integer)
        _Parent.ActivateDialog(DialogIndex, Not FormHiddenBySteps)
    End Sub

#End Region

#Region "im_methods"

    ''' <summary>
    ''' Initialize state list and state machine list
    ''' </summary>
    ''' <param name="EnumType"></param>
    ''' <remarks></remarks>
    Private Sub FillStepList(ByVal EnumType As Type)
        ' GetNames orders the names by value. With values 0..n-1 the array index equals the step
        ' number.
        _StepStates = [Enum].GetNames(EnumType)
    End Sub

    Private Function DoTransition(ByVal NewState As Integer) As StateResult
        DoTransition = StateResult.Continue

        ' check requested state ranges
        If NewState >= _StepStates.Count Then
            NewState = 0
        End If

        ' An inactive handler ignores every request and returns Continue.
        If _IsActive AndAlso NewState > 0 Then
            ' SwitchFunction may set this above 0 to redirect to another step. Only one redirect
            ' is followed, and a redirect set during the redirect is ignored.
            Dim NewNewState As Integer = 0

            ' execute transition for requested state
            DoTransition = _ToolCmdBehavior.SwitchFunction(Me, NewState, NewNewState)

            ' The step is stored whatever SwitchFunction returned, including Error and Abort.
            _CurrentState = NewState
            If DoTransition = StateResult.Continue And NewNewState > 0 Then
                NewState = NewNewState
                ' execute transition for new requested state
                DoTransition = _ToolCmdBehavior.SwitchFunction(Me, NewState, NewNewState)
                _CurrentState = NewState
            End If

            If DoTransition = StateResult.Continue Then
                ' All OK
                If CmdDefinition.DoDialog Then
                    ' Steps that set FormHiddenBySteps keep the form hidden without the hide
                    ' counting as a deactivate.
                    If FormHiddenBySteps Then
                        _Parent.FormSwitchDisplay(False)
                    Else
                        _Parent.FormSwitchDisplay(True)
                    End If
                End If
            ElseIf DoTransition = StateResult.Error Then
                ' abort execution with error
                If CmdDefinition.DoDialog Then
                    ' On error the form is hidden and the hidden flag cleared, so the next
                    ' activation starts shown.
                    _Parent.FormSwitchDisplay(False)
                    FormHiddenBySteps = False
                End If

                ' Run-and-terminate commands end by themselves and are not terminated here.
                If Not CmdDefinition.RunAndTerminate Then
                    ' terminate command on error
                    _Parent.TerminateCommand()
                End If
            ElseIf DoTransition = StateResult.Abort AndAlso Not CmdDefinition.RunAndTerminate Then
                ' terminate command on abort
                _Parent.TerminateCommand()
            End If

        ElseIf _IsActive AndAlso NewState = 0 Then
            ' deactivate
            If CmdDefinition.DoDialog Then
                _Parent.FormSwitchDisplay(False)
                FormHiddenBySteps = False
            End If

            ' SwitchFunction gets a closing call with step 0 only if a step above 0 was active.
            ' Any redirect it sets is ignored.
            If _CurrentState > 0 Then
                ' must do a closing transition if currently in an active state
                Dim closingStep As Integer = 0
                DoTransition = _ToolCmdBehavior.SwitchFunction(Me, NewState, closingStep)
                _CurrentState = 0
            End If

            ' After deactivation the next DoInit repeats the full setup.
            _IsActive = False
            _IsInitialized = False
        End If
    End Function

#End Region

End Class

''' <summary>
''' Abstract class provides the framework for all commands to implement default behaviour
''' The overloaded functions should be copied and implemented in the command functions over
''' the commands should use a state handler.
''' Unimplemented functions will give a message to state what functions are implemented
''' The code in this formulation is in Visual Basic, so all code style should be ported to
''' the application specific language.
''' </summary>
''' <remarks></remarks>
Friend MustInherit Class CommandBehavior

    ''' <summary>
    ''' Base behaviours only show a message box. Commands that can be reactivated or deactivated
    ''' must override these.
    ''' </summary>
    Friend Overridable Sub ReactivateEventFunction(ByVal SController As BehaviorHandler)
        MsgBox("Reactivate function not implemented", MsgBoxStyle.OkOnly, "Language Switch")
    End Sub

    Friend Overridable Sub DeactivateEventFunction(ByVal SController As BehaviorHandler)
        MsgBox("Deactivate function not implemented", MsgBoxStyle.OkOnly, "Language Switch")
    End Sub

    Friend Overridable Function MouseClickFunction(ByVal SController As BehaviorHandler, _
                                                   ByVal sButton As Short, _
                                                   ByVal sShift As Short, _
                                                   ByVal dX As Double, _
                                                   ByVal dY As Double, _
                                                   ByVal dZ As Double, _
                                                   ByVal lKeyPointType As Integer, _
                                                   ByVal pGraphicDispatch As Object) As BehaviorHandler.StateResult
        MsgBox("Mouse click not implemented", MsgBoxStyle.OkOnly, "Language Switch")
        Return BehaviorHandler.StateResult.NotImplemented
    End Function

    Friend Overridable Function KeyPressFunction(ByVal SController As BehaviorHandler, _
                                                 ByRef KeyAscii As Short) As BehaviorHandler.StateResult
        MsgBox("Key press not implemented", MsgBoxStyle.OkOnly, "Language Switch")
        Return BehaviorHandler.StateResult.NotImplemented
    End Function

    ''' <summary>
    ''' The default returns Continue and leaves SwitchToStep at 0, so the handler stays on NewStep
    ''' and makes no second switch.
    ''' </summary>
    Friend Overridable Function SwitchFunction(ByVal SController As BehaviorHandler, _
                                               ByVal NewStep As Integer, _
                                               ByRef SwitchToStep As Integer) As BehaviorHandler.StateResult
        MsgBox("Switched to step " & NewStep & ", not implemented", MsgBoxStyle.OkOnly, "Language Switch")
        Return BehaviorHandler.StateResult.Continue
    End Function

    ''' <summary>
    ''' InitStep runs inside DoInit. Return Continue and leave the handler on a step above 0 for
    ''' DoInit to mark it initialized. Any other result resets it to step 0, inactive.
    ''' </summary>
    Friend MustOverride Function InitStep(ByVal SController As BehaviorHandler) As BehaviorHandler.StateResult

    ''' <summary>
    ''' Reference to the Enumerations that qualify the types
    ''' </summary>
    ''' <value></value>
    Public MustOverride ReadOnly Property StepStatesType As Type

End Class

''' <summary>
''' Used by DoInit when the command definition has no Behavior.
''' </summary>
Friend Class StandardCommandBehavior
    Inherits CommandBehavior

    ''' <summary>
    ''' Names are read by position, so index 0 must stay the idle state. A switch to 0 deactivates
    ''' the command.
    ''' </summary>
    Private Enum CommandStepStates
        STEP_Idle
        STEP_Active
    End Enum

    Friend Overrides Function InitStep(ByVal SController As BehaviorHandler) As BehaviorHandler.StateResult
        ' Next from step 0 requests step 1 (STEP_Active). Because SwitchFunction is not
        ' overridden, that switch shows the "not implemented" message.
        Return SController.SwitchState(BehaviorHandler.SwitchTransition.Next)
    End Function

    ''' <summary>
    ''' Must be an Enum whose values run 0, 1, 2… without gaps, because step numbers index the list
    ''' of names.
    ''' </summary>
    Public Overrides ReadOnly Property StepStatesType As Type
        Get
            Return GetType(CommandStepStates)
        End Get
    End Property

End Class

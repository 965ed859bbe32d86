''' <summary>
''' Base of the command behaviours. A command without a behaviour of its own gets this
''' one: InitStep moves to step 1, steps do nothing, mouse and key events are not implemented. Tools
''' override the members they need.
''' </summary>
Public Class StandardCommandBehavior

    ''' <summary>
    ''' Runs when the command is activated the first time. Continue or FunctionPerformed with an active
    ''' handler starts the step sequence.
    ''' </summary>
    Public Overridable Function InitStep(ByVal BH As BehaviorHandler) As BehaviorHandler.EStateResult
        Return BH.SwitchState(BehaviorHandler.ESwitchTransition.NextStep)
    End Function

    ''' <summary>
    ''' Does the work of step NewStep (0 = the closing call). Setting SwitchToStep above 0 redirects
    ''' once to that step.
    ''' </summary>
    Public Overridable Function SwitchFunction(ByVal BH As BehaviorHandler, ByVal NewStep As Integer, ByRef SwitchToStep As Integer) As BehaviorHandler.EStateResult
        Return BehaviorHandler.EStateResult.Continue
    End Function

    ''' <summary>
    ''' Called for each dialog after it was created (index into CommandHandler.Dialogs).
    ''' </summary>
    Public Overridable Sub InitDialog(ByVal CmdHandler As CommandHandler, ByVal DialogIndex As Integer)
    End Sub

    ''' <summary>
    ''' Called for each dialog before it is closed, with its display information.
    ''' </summary>
    Public Overridable Sub SaveDialog(ByVal CmdHandler As CommandHandler, ByVal DialogIndex As Integer, ByVal DialogInfo As IDialog.DialogDisplayInformation)
    End Sub

    ''' <summary>
    ''' Called before the command bar is built; a behaviour adds its groups and elements here.
    ''' </summary>
    Public Overridable Sub InitCommandBar(ByVal CmdHandler As CommandHandler)
    End Sub

    Public Overridable Sub ReactivateEventFunction(ByVal BH As BehaviorHandler)
    End Sub

    Public Overridable Sub DeactivateEventFunction(ByVal BH As BehaviorHandler)
    End Sub

    Public Overridable Function KeyPressFunction(ByVal BH As BehaviorHandler, ByRef KeyAscii As Short) As BehaviorHandler.EStateResult
        Return BehaviorHandler.EStateResult.NotImplemented
    End Function

    Public Overridable Function MouseClickFunction(ByVal BH As BehaviorHandler, ByVal sButton As Short, ByVal sShift As Short,
                                                   ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double,
                                                   ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object) As BehaviorHandler.EStateResult
        Return BehaviorHandler.EStateResult.NotImplemented
    End Function

    Public Overridable Function MouseDragFunction(ByVal BH As BehaviorHandler, ByVal sButton As Short, ByVal sShift As Short,
                                                  ByVal dStartX As Double, ByVal dStartY As Double, ByVal dStartZ As Double,
                                                  ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double,
                                                  ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object) As BehaviorHandler.EStateResult
        Return BehaviorHandler.EStateResult.NotImplemented
    End Function

End Class

''' <summary>
''' define a solid Edge command
''' </summary>
''' <remarks></remarks>
Partial Friend Class SECommand
    ''' <summary>
    ''' Wraps one Solid Edge command object for a CommandInfo; IsStarted and IsDeactivated
    ''' follow it through start, deactivate, reactivate and terminate.
    ''' </summary>
    Private _TCommandInfo As CommandInfo
    Private _SECommand As SolidEdgeFramework_VALRETIA.Command
    Private _SEMouse As SolidEdgeFramework_VALRETIA.Mouse
    Private _IsStarted As Boolean
    Private _IsDeactivated As Boolean

    Public Sub New()
        IsStarted = False
        IsDeactivated = False
    End Sub
    Friend ReadOnly Property TCommandInfo() As CommandInfo
        Get
            Return _TCommandInfo
        End Get
    End Property
    Friend ReadOnly Property SEMouse() As SolidEdgeFramework_VALRETIA.Mouse
        Get
            Return _SEMouse
        End Get
    End Property
    Friend Property IsStarted() As Boolean
        Get
            Return _IsStarted
        End Get
        Set(ByVal value As Boolean)
            _IsStarted = value
        End Set
    End Property
    Friend Property IsDeactivated() As Boolean
        Get
            Return _IsDeactivated
        End Get
        Set(ByVal value As Boolean)
            _IsDeactivated = value
        End Set
    End Property

    ''' <summary>
    ''' start the command
    ''' </summary>
    ''' <param name="TCInfo"></param>
    ''' <returns> true for success</returns>
    ''' <remarks>call when command enabled by activation machine and user has clicked </remarks>
    Public Function StartCommand(ByVal TCInfo As CommandInfo) As Boolean
        ' A missing CommandInfo returns False with nothing changed. A missing application
        ' returns False only after the CommandInfo is stored and the user options are read.
        If TCInfo Is Nothing Then Return False
        _TCommandInfo = TCInfo
        VALRETIATool.MyOptions.ReadMyUserChanges()

        If VALRETIATool.SEApplication Is Nothing Then Return False
        _IsDeactivated = False
        _IsStarted = True
        ' A dialog command always uses the form-show type. Without a dialog, RunAndTerminate
        ' selects the terminate type instead.
        If _TCommandInfo.HasDialog Then
            _SECommand = VALRETIATool.SEApplication.CreateCommand(SolidEdgeFramework_VALRETIA.SeCmdType.igCommandFormShow)
            ' Handlers are attached before Start so that events raised once the command runs
            ' reach them.
            AddAllHandlers(TCommandInfo.HasDialog, _TCommandInfo.DoMouseEvents, _TCommandInfo.DoKeyboardEvents)
            _SECommand.Start()

        Else
            If _TCommandInfo.RunAndTerminate Then
                _SECommand = VALRETIATool.SEApplication.CreateCommand(SolidEdgeFramework_VALRETIA.SeCmdType.igCommandTerminateType)
            Else
                _SECommand = VALRETIATool.SEApplication.CreateCommand(SolidEdgeFramework_VALRETIA.SeCmdType.igCommandFormShow)
            End If

            AddAllHandlers(TCommandInfo.HasDialog, _TCommandInfo.DoMouseEvents, _TCommandInfo.DoKeyboardEvents)
            _SECommand.Start()
        End If
        Return True
    End Function
    ''' <summary>
    '''  Stop the command 
    '''  call only when command is terminated from outside (not by click, only in case of error forces)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub TerminateCommand()
        ' Dereferences the stored CommandInfo, so this is only valid after StartCommand has
        ' stored one.
        If _TCommandInfo.HasDialog Then
            If Not _TCommandInfo.Dialogs(0) Is Nothing Then
                _TCommandInfo.Dialogs(0).Hide()

            End If
        Else
            If _TCommandInfo.RunAndTerminate Then
                'Do nothing
            End If
        End If

        _IsStarted = False
        ' Only hides the dialog and sets Done. Handler removal and saving the options are left
        ' to CmdTerminateHandler.
        _SECommand.Done = True
    End Sub

#Region "Command_Handler"
    '----- here come the Basic command handlers --------------------------
    ''' <summary>
    '''  Command Activate 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CmdActivateHandler()
        Try
            ' A run-and-terminate command reruns DoInit on every activation, also after a
            ' deactivation, and never sets Done here.
            If _TCommandInfo.RunAndTerminate Then
                'for a single run command the Do-Init function does the complete action
                _TCommandInfo.ToolSteps.DoInit(_TCommandInfo)
            Else
                ' After a deactivation the steps are restored with DoReactivateFunction
                ' instead of being initialised again.
                If Not _IsDeactivated Then
                    _TCommandInfo.ToolSteps.DoInit(_TCommandInfo)
                    If Not _TCommandInfo.ToolSteps.IsActive Then
                        'Signal to our happy little command object that we are done.
                        _SECommand.Done = True
                    End If
                Else
                    'set it up again
                    _TCommandInfo.ToolSteps.DoReactivateFunction()
                End If
            End If
            ' Skipped when a step throws. The exception is only shown, so the deactivated flag
            ' keeps its value.
            _IsDeactivated = False
        Catch ex As Exception
            'Just to be safe 
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Command DeActivate 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CmdDeactivateHandler()
        'set actual handler out of function (exit)
        _TCommandInfo.ToolSteps.DoDeactivateFunction()
        'set DeActivate Flag
        _IsDeactivated = True
    End Sub
    ''' <summary>
    ''' Command Terminate
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CmdTerminateHandler()
        ' abort and reset steps (cleanup)
        _TCommandInfo.ToolSteps.SwitchState(CmdStepController.ESwitchTransition.Abort, 0)
        'so the next time the command is not active a forced abort is useful
        Try
            ' Failures here are ignored so the command object is still released and the flags
            ' reset.
            ToolBase.SetStatusBar(VALRETIATool.SEApplication, "")
            RemoveAllHandlers(TCommandInfo.HasDialog, _TCommandInfo.DoMouseEvents, _TCommandInfo.DoKeyboardEvents)
        Catch ex1 As Exception

        End Try
        'Release our command object
        _SECommand = Nothing
        ' Saved on every terminate, matching the read in StartCommand.
        VALRETIATool.MyOptions.SaveMyUserChanges()
        'Reset our flags.
        _IsDeactivated = False
        _IsStarted = False
    End Sub
    ''' <summary>
    ''' CmdIdleHandler idle function not used for atcivation grey
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CmdIdleHandler(ByVal lCount As Integer, ByRef pbMore As Boolean)
        'If the command client does not define a command state interface we should 
        'check the activation state in here
        If Not _IsDeactivated Then
            ' Runs on each idle call while not deactivated. DialogToTop gets True only while
            ' the application window is minimized.
            If VALRETIATool.SEApplication.WindowState = SolidEdgeFramework_VALRETIA.SeWindowState.seWindowStateMinimized Then
                _TCommandInfo.DialogToTop(True)
            Else
                _TCommandInfo.DialogToTop(False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Command keyboard handler just step function
    ''' </summary>
    ''' <param name="KeyAscii"></param>
    ''' <remarks></remarks>
    Private Sub CmdKeyPressHandler(ByRef KeyAscii As Short)
        ' Any result other than Continue ends the command.
        If _TCommandInfo.ToolSteps.DoStepKeyPress(KeyAscii) <> CmdStepController.EStateResult.Continue Then
            _SECommand.Done = True
        End If
    End Sub
    ''' <summary>
    ''' Mouse handler just step function
    ''' </summary>
    ''' <param name="sButton"></param>
    ''' <param name="sShift"></param>
    ''' <param name="dX"></param>
    ''' <param name="dY"></param>
    ''' <param name="dZ"></param>
    ''' <param name="pWindowDispatch"></param>
    ''' <param name="lKeyPointType"></param>
    ''' <param name="pGraphicDispatch"></param>
    ''' <remarks></remarks>
    Private Sub MouseClickHandler(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double,
                            ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object,
                            ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object)
        ' The window dispatch is not passed on to the step controller. Any result other than
        ' Continue ends the command.
        If _TCommandInfo.ToolSteps.DoStepMouseClick(sButton, sShift, dX, dY, dZ, lKeyPointType, pGraphicDispatch) <> CmdStepController.EStateResult.Continue Then
            _SECommand.Done = True
        End If
    End Sub

#End Region

End Class

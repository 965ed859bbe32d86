Imports SolidEdgeFramework_VALRETIA
Imports System.Windows.Forms
Imports VALRETIAToolInterface

Partial Class CommandHandler


    ' Variables we observe
    Private _CommandID As Integer = 0

    Private _Parent As ToolCommands
    Private _CmdDefinition As CommandDefinition


    Private _BehaviorHnd As BehaviorHandler         ' the behavior handler for this instance
    Private _SECommand As SolidEdgeFramework_VALRETIA.Command
    Private _SEMouse As Mouse

    ''' <summary>
    ''' -1 means no active dialog. ActiveDialog then returns Nothing and display calls do nothing.
    ''' </summary>
    Private _ActiveDialogIndex As Integer = -1
    Private _Dialogs As New List(Of System.Windows.Forms.Form)

    Private _IsStarted As Boolean = False
    Private _IsDeactivated As Boolean = False

    ''' <summary>
    ''' Blocks creation without a ToolCommands parent.
    ''' </summary>
    Private Sub New()

    End Sub

    Friend Sub New(parent As ToolCommands)
        _Parent = parent
    End Sub

    Friend ReadOnly Property CommandID As Integer
        Get
            Return _CommandID
        End Get
    End Property

    Friend ReadOnly Property Parent As ToolCommands
        Get
            Return _Parent
        End Get
    End Property

    Friend ReadOnly Property CmdDefinition As CommandDefinition
        Get
            Return _CmdDefinition
        End Get
    End Property

    Friend ReadOnly Property BehaviorHnd As BehaviorHandler
        Get
            Return _BehaviorHnd
        End Get
    End Property

    Friend ReadOnly Property Dialogs As List(Of System.Windows.Forms.Form)
        Get
            Return _Dialogs
        End Get
    End Property

    Friend ReadOnly Property ActiveDialog As System.Windows.Forms.Form
        Get
            If _ActiveDialogIndex >= 0 Then
                Return _Dialogs.Item(_ActiveDialogIndex)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Friend ReadOnly Property ActiveDialogIndex As Integer
        Get
            Return _ActiveDialogIndex
        End Get
    End Property


    Friend ReadOnly Property SEMouse As Mouse
        Get
            Return _SEMouse
        End Get
    End Property

    ' initialize de- and activation-states
    Friend Property IsStarted As Boolean
        Get
            Return _IsStarted
        End Get
        Set(value As Boolean)
            _IsStarted = value
        End Set
    End Property
    Friend Property IsDeactivated As Boolean
        Get
            Return _IsDeactivated
        End Get
        Set(value As Boolean)
            _IsDeactivated = value
        End Set
    End Property

#Region "Start/Terminate Command"
    ''' <summary>
    ''' Returns False for a missing definition or when there is no Solid Edge application. Options
    ''' are read before the command is created.
    ''' </summary>
    Public Function StartCommand(CmdDefinition As CommandDefinition) As Boolean
        If CmdDefinition Is Nothing Then
            Return False
        End If
        _CommandID = CmdDefinition.CommandID
        _CmdDefinition = CmdDefinition
        _BehaviorHnd = New BehaviorHandler(Me)
        VALRETIATool.ToolOptions.ReadMyUserChanges()


        If VALRETIATool.SEApplication Is Nothing Then Return False
        _IsDeactivated = False
        _IsStarted = True
        If _CmdDefinition.DoDialog Then
            ' For dialog commands, initialization continues in the activate event after Start.
            _SECommand = VALRETIATool.SEApplication.CreateCommand(SolidEdgeConstants.SEFrameworkConstants.igCommand)
            AddAllHandlers(_CmdDefinition.DoDialog, _CmdDefinition.DoMouseEvents, _CmdDefinition.DoKeyboardEvents)
            _SECommand.Start()
            ' do the rest in the start event
        Else
            If _CmdDefinition.RunAndTerminate Then
                ' igModal is used only for run-and-terminate commands. All others use igCommand.
                _SECommand = VALRETIATool.SEApplication.CreateCommand(SolidEdgeConstants.SEFrameworkConstants.igModal)
            Else
                _SECommand = VALRETIATool.SEApplication.CreateCommand(SolidEdgeConstants.SEFrameworkConstants.igCommand)
                ' to force the termination event to run before the activate event
            End If
            AddAllHandlers(_CmdDefinition.DoDialog, _CmdDefinition.DoMouseEvents, _CmdDefinition.DoKeyboardEvents)
            _SECommand.Start()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Options are saved before Done is set.
    ''' </summary>
    Public Sub TerminateCommand()
        If _CmdDefinition.DoDialog Then
            RemoveAllDialogs()
        ElseIf _CmdDefinition.RunAndTerminate Then

        End If
        _IsStarted = False
        VALRETIATool.ToolOptions.SaveMyUserChanges()
        _SECommand.Done = True
    End Sub

    ''' <summary>
    ''' Ignored while deactivated or with no active dialog. Show stays hidden while
    ''' FormHiddenBySteps is set.
    ''' </summary>
    Public Sub FormSwitchDisplay(Show As Boolean)
        If _IsDeactivated Then Return
        If _ActiveDialogIndex < 0 Then Return
        If Show Then
            If Not _BehaviorHnd.FormHiddenBySteps Then
                ActiveDialog.Show()
            End If
        Else
            ActiveDialog.Hide()
        End If
    End Sub

    Public Sub FormToTop()
        If _ActiveDialogIndex >= 0 Then
            If _CmdDefinition.DialogFloating Then
                If ActiveDialog.Visible Then
                    ' Raising and clearing TopMost brings the form to the front without leaving it
                    ' always on top.
                    ActiveDialog.TopMost = True
                    ActiveDialog.TopMost = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' An out-of-range index clears the active dialog but does not hide the one shown before.
    ''' </summary>
    Friend Sub ActivateDialog(DialogIndex As Integer, Show As Boolean)
        If DialogIndex >= 0 And DialogIndex < _Dialogs.Count Then
            _ActiveDialogIndex = DialogIndex
            FormSwitchDisplay(Show)
        Else
            _ActiveDialogIndex = -1
        End If
    End Sub

    ''' <summary>
    ''' Exceptions from one dialog are swallowed so the others still close. The list is always
    ''' cleared.
    ''' </summary>
    Friend Sub RemoveAllDialogs()
        For Each dlg As System.Windows.Forms.Form In _Dialogs
            If Not dlg Is Nothing Then
                Try
                    dlg.Hide()
                    dlg.Close()
                    dlg = Nothing
                Catch ex As Exception

                End Try
            End If
        Next
        _Dialogs.Clear()
        _ActiveDialogIndex = -1
    End Sub

#End Region

#Region "Event Handlers"

    ' Initializes the command
    Private Sub CmdActivateHandler()
        Try
            If _CmdDefinition.RunAndTerminate Then
                _BehaviorHnd.DoInit(Me)
            Else
                ' when the Run Type is Modal the activate event is executed before the
                ' deactivate event of the previously running command
                ' to overcome the problem return from this sub in this case
                ' the activate event will be retriggered after the termination event 
                ' of the deactivated command 
                If Not _IsDeactivated Then
                    _BehaviorHnd.DoInit(Me)
                    ' If initialization left the behavior inactive, the command ends at once.
                    If Not _BehaviorHnd.IsActive Then
                        _SECommand.Done = True
                    End If
                Else
                    '_IsDeactivated is true use this to reactivate the command meaning a real further usage or file selection
                    _IsDeactivated = False
                    FormSwitchDisplay(True)
                    'Init all parameters for reactivation
                    _BehaviorHnd.ToolCommandBehavior.ReactivateEventFunction(_BehaviorHnd)
                End If
            End If
            _IsDeactivated = False
        Catch ex As System.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ' Called when the command is being deactivated (i.e. not the active command any longer)
    Private Sub CmdDeactivateHandler()
        ' Hiding must happen before _IsDeactivated is set, because FormSwitchDisplay does nothing
        ' once it is true.
        FormSwitchDisplay(False)
        _BehaviorHnd.ToolCommandBehavior.DeactivateEventFunction(_BehaviorHnd)
        _IsDeactivated = True
    End Sub

    ' Called when command is being terminated
    Private Sub CmdTerminateHandler()

        'restore form status if commmand ends without completion
        _BehaviorHnd.SwitchState(BehaviorHandler.SwitchTransition.Abort, 0)
        Try
            If _CmdDefinition.DoDialog Then
                RemoveAllDialogs()
            End If

            SetStatusBar(VALRETIATool.SEApplication, "")
            RemoveAllHandlers(_CmdDefinition.DoDialog, _CmdDefinition.DoMouseEvents, _CmdDefinition.DoKeyboardEvents)
        Catch ex As Exception

        End Try
        ' Runs even when cleanup above threw.
        VALRETIATool.ToolOptions.SaveMyUserChanges()
        _IsDeactivated = False
        _IsStarted = False
        ' do not set the command's state to done here so it is not restarted after termination
    End Sub

    ' Idle Handler
    Private Sub CmdIdleHandler(ByVal lCount As Integer, ByRef pbMore As Boolean)
        If Not _IsDeactivated Then
            ' Only for floating forms of commands with a dialog flag. A minimized app hides the
            ' form; otherwise it is raised each idle cycle.
            If _CmdDefinition.DoDialog And _CmdDefinition.DialogFloating Then
                ' always show (visible only works in floating mode) and place it top most in case of real modalless
                If VALRETIATool.SEApplication.WindowState = SolidEdgeFramework_VALRETIA.SolidEdgeConstants.WindowState.igWinStateMinimized Then
                    FormSwitchDisplay(False)
                Else
                    FormToTop()
                End If
            End If
        End If
    End Sub

    Private Sub CmdKeyPressHandler(ByRef KeyAscii As Short)
        ' observing KeyPress events so pass to the KeyPress event handler
        Dim res As BehaviorHandler.StateResult = _BehaviorHnd.ToolCommandBehavior.KeyPressFunction(_BehaviorHnd, KeyAscii)

        ' Any result other than Continue or NotImplemented ends the command.
        If res = BehaviorHandler.StateResult.NotImplemented Then
            MsgBox("this key press is no implemented")
        ElseIf res <> BehaviorHandler.StateResult.Continue Then
            _SECommand.Done = True
        End If
    End Sub

    Private Sub MouseClickHandler(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object)

        Dim res As BehaviorHandler.StateResult = _BehaviorHnd.ToolCommandBehavior.MouseClickFunction(_BehaviorHnd, sButton, sShift, dX, dY, dZ, lKeyPointType, pGraphicDispatch)

        If res = BehaviorHandler.StateResult.NotImplemented Then
            MsgBox("this mouse click is no implemented")
        ElseIf res <> BehaviorHandler.StateResult.Continue Then
            _SECommand.Done = True
        End If
    End Sub

#End Region


End Class

Imports System.Runtime.InteropServices

Imports SolidEdgeFramework_VALRETIA

Imports VALRETIA.Framework.Text
Imports VALRETIA.Framework.Config

Partial Public Class CommandHandler


    ''' <summary>
    ''' Stays 0 until StartCommand copies the id from the command definition.
    ''' </summary>
    Private _CommandID As Integer = 0
    Private _Parent As ToolCommandsBase             '' the parent tool class
    Private _SEApp As SolidEdgeFramework_VALRETIA.Application  '' the solidedge Application
    Private _MyNLS As NLS                       '' Natural language support 
    Private _MyOptions As ToolOptions                                        'property
    Private _CmdDefinition As CommandDefinition 'property
    Private _BehaviorHnd As BehaviorHandler 'property
    Private _SECommand As SolidEdgeFramework_VALRETIA.Command
    Private _SEMouse As SolidEdgeFramework_VALRETIA.Mouse
    ''' <summary>
    ''' -1 means no dialog is active. ActiveDialog then returns Nothing, and FormSwitchDisplay works
    ''' on the command bar instead.
    ''' </summary>
    Private _ActiveDialogIndex As Integer = -1                          'property
    Private _Dialogs As List(Of DialogInformation) 'object
    Private _CommandBar As CommandBar    'object
    Private CommandIsTermiating As Boolean
    Private _IsStarted As Boolean
    Private _IsDeactivated As Boolean
    Private _TestMode As Boolean '' this state is only set if command is running in test mode (interactive run without connected SE app) 


    ''' <summary>
    ''' Kept private so that every instance created outside this class goes through the
    ''' four-argument constructor.
    ''' </summary>
    Private Sub New()
        MyBase.New()
        Me.CommandIsTermiating = False
        Me.IsStarted = False
        Me.IsDeactivated = False
        Me.TestMode = False
    End Sub

    ''' <summary>
    ''' Only the dialog list is created here. The behavior handler, the command bar and the Solid
    ''' Edge command are created in StartCommand.
    ''' </summary>
    Public Sub New(ByVal parent As ToolCommandsBase, ByVal SEApp As SolidEdgeFramework_VALRETIA.Application, ByVal ToolNLS As NLS, ByVal ToolOptions As ToolOptions)
        MyBase.New()
        Me.CommandIsTermiating = False
        Me.IsStarted = False
        Me.IsDeactivated = False
        Me.TestMode = False

        _Parent = parent
        _Dialogs = New List(Of DialogInformation)
        _SEApp = SEApp
        _MyNLS = ToolNLS
        _MyOptions = ToolOptions
    End Sub


#Region "Properties"

    ReadOnly Property CommandID() As Integer
        Get
            Return _CommandID
        End Get
    End Property


    ReadOnly Property Parent() As ToolCommandsBase
        Get
            Return Me._Parent
        End Get
    End Property

    Public ReadOnly Property SEApplication() As SolidEdgeFramework_VALRETIA.Application
        Get
            Return Me._SEApp
        End Get
    End Property

    Public ReadOnly Property ToolNls As NLS
        Get
            Return _MyNLS
        End Get
    End Property


    Public ReadOnly Property ToolOptions As ToolOptions
        Get
            Return _MyOptions
        End Get
    End Property

    Public ReadOnly Property CmdDefinition() As CommandDefinition
        Get
            Return _CmdDefinition
        End Get
    End Property

    Public ReadOnly Property BehaviorHnd() As BehaviorHandler
        Get
            Return _BehaviorHnd
        End Get
    End Property

    Public ReadOnly Property Dialogs() As List(Of DialogInformation)
        Get
            Return _Dialogs
        End Get
    End Property

    Public ReadOnly Property ActiveDialog() As DialogInformation
        Get
            ' Only the lower bound is checked here. ActivateDialog only stores indexes that are
            ' inside the list, and RemoveAllDialogs resets the index to -1 when it clears the
            ' list.
            If _ActiveDialogIndex >= 0 Then
                Return _Dialogs(_ActiveDialogIndex)
            Else
                Return Nothing
            End If
        End Get
    End Property
    ReadOnly Property ActiveDialogIndex As Integer
        Get
            Return _ActiveDialogIndex
        End Get
    End Property

    ReadOnly Property CommandBar As CommandBar
        Get
            Return _CommandBar
        End Get
    End Property

    ReadOnly Property SEMouse() As SolidEdgeFramework_VALRETIA.Mouse
        Get
            Return _SEMouse
        End Get
    End Property

    Public Property IsStarted As Boolean
        Get
            Return _IsStarted
        End Get
        Set(value As Boolean)
            _IsStarted = value
        End Set
    End Property

    Public Property IsDeactivated As Boolean
        Get
            Return _IsDeactivated
        End Get
        Set(value As Boolean)
            _IsDeactivated = value
        End Set
    End Property
    Public Property TestMode As Boolean
        Get
            Return _TestMode
        End Get
        Set(value As Boolean)
            _TestMode = value
        End Set
    End Property
#End Region

    ''**********************************************************************************
    ''**********************************************************************************
    ''**********************************************************************************
    ''the class delegates
    ''**********************************************************************************
    ''**********************************************************************************
    ''**********************************************************************************


    Public Function StartCommand(ByVal CmdDefinition As CommandDefinition) As Boolean

        ' Returns False before any state is changed when no definition is given.
        If CmdDefinition Is Nothing Then Return False
        _CommandID = CmdDefinition.CommandID
        _CmdDefinition = CmdDefinition

        '' the behaviour handler is create early to enable the initalisation of the dialogs state vars
        _BehaviorHnd = New BehaviorHandler(Me)

        '' the CommandBar Object is created in the start as we must break the reference chain through the
        '' forms that implement the CommonInterface
        Me._CommandBar = New CommandBar(Me)

        'new 19.06.2014 read the private changes of the toolOptions (maybe changed by different instance of VALRETIATools due to changes not yet saved
        _MyOptions.ReadMyUserChanges()

        ' By this point the behavior handler, the command bar and the user options are already set
        ' up. A missing application still returns False with IsStarted left False.
        If _SEApp Is Nothing Then Return False

        _IsDeactivated = False
        _IsStarted = True
        ' Forms are created before the Solid Edge command and its event handlers. In test mode the
        ' activate handler is called directly instead of starting the command.
        If _CmdDefinition.DoDialog Or _CmdDefinition.DoCommandBar Then
            Try

                Me.CreateForms(_MyOptions)

                ''2. create the Solid Edge command
                _SECommand = _SEApp.CreateCommand(SolidEdgeConstants.SEFrameworkConstants.igCommand)

                ''3. build the Commandevents needed
                Me.AddAllHandlers(True, _CmdDefinition.DoMouseEvents, _CmdDefinition.DoKeyboardEvents)

                ''4. do commandinit
                If Me._TestMode Then
                    Me.CmdActivateHandler()
                Else
                    _SECommand.Start()
                End If

                Return True

            Catch ex As Exception
                Me._IsStarted = False
                Return False
            End Try

        Else
            ''there is no dialog command button to control the tools actions
            ''adhoc start and stop - no 
            If Me._CmdDefinition.RunAndTerminate Then
                _SECommand = _SEApp.CreateCommand(SolidEdgeConstants.SEFrameworkConstants.igModal)
            Else
                _SECommand = _SEApp.CreateCommand(SolidEdgeConstants.SEFrameworkConstants.igCommand)
            End If


            ''3. build the Commandevents needed
            Me.AddAllHandlers(False, _CmdDefinition.DoMouseEvents, _CmdDefinition.DoKeyboardEvents)

            ''4. do commandinit
            _SECommand.Start()

            Return True
        End If

    End Function


    Public Sub TerminateCommand()
        ' The flag is set before any cleanup, so a second call returns at once, even one made
        ' during cleanup. It is never reset, so one handler instance terminates only once.
        If Me.CommandIsTermiating Then Return
        Me.CommandIsTermiating = True

        If Me._CmdDefinition.DoDialog Or CmdDefinition.DoCommandBar Then
            Me.RemoveAllDialogs()
        Else
            If Me._CmdDefinition.RunAndTerminate Then
                'no actions here as terminate commands done in activate section
            End If
        End If
        Me._IsStarted = False
        'new 19.06.2014 SAVE the private changes of the toolOptions
        _MyOptions.SaveMyUserChanges()

        _SECommand.Done = True
        ' In test mode the terminate handler is called directly. This matches the key and mouse
        ' handlers below.
        If Me._TestMode Then Me.CmdTerminateHandler()


    End Sub


    ''' <summary>
    ''' Does nothing while the command is deactivated, so idle calls cannot bring the forms back. An
    ''' active dialog takes precedence over the command bar. A dialog hidden by the behavior steps
    ''' stays hidden even when Show is True.
    ''' </summary>
    Public Sub FormSwitchDisplay(ByVal Show As Boolean)
        ''switch the visibility of the form while taking in care other states to control 


        If _IsDeactivated Then Return
        If _ActiveDialogIndex >= 0 Then
            If Show Then
                If Not _BehaviorHnd.FormHiddenBySteps Then Me.ActiveDialog.Form.Show()
            Else ' Not show
                Me.ActiveDialog.Form.Hide()
            End If
        Else
            If Me.CmdDefinition.DoCommandBar Then
                If Show Then
                    Me.CommandBar.Show()
                Else
                    Me.CommandBar.Hide()
                End If
            End If
        End If
    End Sub

    Public Sub ActivateDialog(ByVal DialogIndex As Integer, ByVal Show As Boolean)
        ' An index outside the list clears the active dialog without hiding the form that is
        ' currently shown.
        If DialogIndex >= 0 And DialogIndex < _Dialogs.Count Then
            _ActiveDialogIndex = DialogIndex
            FormSwitchDisplay(Show)

        Else
            _ActiveDialogIndex = -1


        End If

    End Sub


    Public Sub RemoveAllDialogs()

        Dim i As Integer = 0
        Dim myDI As IDialog.DialogDisplayInformation

        For Each dialoginfo In _Dialogs
            If dialoginfo IsNot Nothing Then
                Try
                    dialoginfo.Form.Hide()
                    ' Dialog state is saved through SaveDialog only while some dialog is active.
                    ' Here i counts only the entries that are not Nothing.
                    If _ActiveDialogIndex >= 0 Then
                        myDI = CType(dialoginfo.Form, IDialog).GetDialogInfo(Me)
                        Me.BehaviorHnd.ToolCommandBehavior.SaveDialog(Me, i, myDI)
                    End If
                    dialoginfo.Form.Close()
                    dialoginfo = Nothing
                Catch ex As Exception
                    ' when one disposed form has a problem, the rest should still be cleaned up
                End Try
                i += 1
            End If
        Next
        ' The list is cleared and the index reset, so ActiveDialog cannot return a closed form.
        _Dialogs.Clear()

        _ActiveDialogIndex = -1

        ' The command bar itself is not closed here. Its form is removed and its display info is
        ' read back only while it is visible.
        If Me.CmdDefinition.DoCommandBar Then
            If Me.CommandBar.Visible Then
                Me.CommandBar.RemoveForm()
                Me.CommandBar.GetDialogInfo(Me)
            End If
        End If

    End Sub

    ''*******************************************************************************************************
    'private functions
    ''*******************************************************************************************************

    Private Sub CreateForms(ByVal TOptions As ToolOptions)
        If Me.CmdDefinition.DoDialog Or CmdDefinition.DoCommandBar Then
            Dim i As Integer
            ' A type that cannot be created as a Form is skipped and not added. Later dialogs then
            ' sit at lower positions in Dialogs than in DialogTypes, so InitDialog receives the
            ' index in Dialogs.
            For i = 0 To CmdDefinition.DialogTypes.Count - 1
                Dim DType As Type = CmdDefinition.DialogTypes(i)
                Dim DI As New DialogInformation(DType)

                Try
                    DI.Form = CType(Activator.CreateInstance(DType), System.Windows.Forms.Form)
                    'new dialog now created
                    'add the dialog to the list of dialogs
                    Me.Dialogs.Add(DI)
                    'init dialog dependant state vars
                    Me.BehaviorHnd.ToolCommandBehavior.InitDialog(Me, Me.Dialogs.Count - 1)
                    'let the dialog set the DialogDisplayInformation
                    CType(DI.Form, IDialog).SetDialogInfo(Me, DI)

                Catch ex As Exception
                    ''nothing, the dialog is invalidated and there is no instance available...
                End Try

            Next

            If _CmdDefinition.DoCommandBar Then
                'no active dialog visibilty , note that in case of dlg visibilty the dlg info is used - see next line
                Me.CommandBar.ToolImageFile = Me.Parent.BaseDirectory & "\Images\" & _CmdDefinition.CommandIcon
                Me.CommandBar.SetDialogInfo(Me, Nothing)
                Me.BehaviorHnd.ToolCommandBehavior.InitCommandBar(Me)
                Me.CommandBar.BuildForm()

            End If
        End If

    End Sub


    Private Sub FormToTop()
        If ActiveDialogIndex >= 0 Then
            If ActiveDialog.DialogFloating And Not ActiveDialog.DisableFormToTop Then
                If ActiveDialog.Form.Visible AndAlso WindowsFormHelper.IsActiveWindow(_SEApp) Then
                    ' Setting TopMost to True and then False raises the form above other windows
                    ' once without pinning it on top. This is done only while Solid Edge is the
                    ' active window.
                    ActiveDialog.Form.TopMost = True
                    ActiveDialog.Form.TopMost = False
                End If
            End If
        ElseIf Me.CmdDefinition.DoCommandBar Then
            If Me.CommandBar.DisplayInfo.DialogFloating And Not Me.CommandBar.DisplayInfo.DisableFormToTop Then
                ' Same raise-once toggle, but without checking which window is active.
                Me.CommandBar.TopMost = True
                Me.CommandBar.TopMost = False
            End If
        End If
    End Sub

    Private Sub CmdActivateHandler()

        Try

            'this activation section executes:
            '1. after the command is started
            '2. on every selection of the command from the command dialog
            '
            'we need to distinguish the 2 cases (1st, 2nd) where we need to differentiate the following subcases:
            '1. interactive start:                                                      --> the command runs until deactivated by user or terminated for other reasons
            '2. silent start:                                                           --> the tool is run until done

            'Hack: make first activation execution: the postaction!!!
            '      on the first Activate executing, check whether we have a postaction to be executed


            Parent.ToolPostActionInfo.ActivateActions()

            ' In RunAndTerminate mode DoInit runs on every activation, whatever the deactivated
            ' state.
            If _CmdDefinition.RunAndTerminate Then
                Me._BehaviorHnd.DoInit()
            ElseIf Not Me._IsDeactivated Then
                '' start state = Nothing --> init the behavior State sequence
                ToolBaseFunctions.SetStatusBar(_SEApp, "")
                Me.BehaviorHnd.DoInit()
                ' If DoInit leaves the behavior inactive, the command ends itself by setting Done.
                If Me.BehaviorHnd.IsActive Then
                    ToolBaseFunctions.SetStatusBar(_SEApp, Me.BehaviorHnd.UserPrompt)
                    ''1. make the form visible
                    ''2. register the commandeventhandlers
                    ''- done in doInit
                Else
                    '' Nothing to do, the behaviosequence of this tool started already in Runandterminate Mode
                    Me._SECommand.Done = True
                End If
            Else
                ''we have temporarily deactivated this command by mouse click
                Me._IsDeactivated = False
                ToolBaseFunctions.SetStatusBar(_SEApp, Me.BehaviorHnd.UserPrompt)
                Me.FormSwitchDisplay(True)
                Me.BehaviorHnd.ToolCommandBehavior.ReactivateEventFunction(BehaviorHnd)
            End If
            Me._IsDeactivated = False


        Catch ex As Exception
            ' Errors are shown to the user and not passed on to the event source.
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub CmdDeactivateHandler()

        '' Exit module/model
        '' turn off form if it exist

        ToolBaseFunctions.SetStatusBar(_SEApp, "")
        ' Must run before the flag is set below, because FormSwitchDisplay does nothing once the
        ' command is deactivated.
        FormSwitchDisplay(False)

        Me.BehaviorHnd.ToolCommandBehavior.DeactivateEventFunction(BehaviorHnd)

        '' set deactivated state
        Me._IsDeactivated = True


    End Sub


    Private Sub CmdTerminateHandler()

        ' The behavior is aborted and its prompts cleared before the dialogs and handlers are
        ' removed.
        _BehaviorHnd.SwitchState(BehaviorHandler.ESwitchTransition.Abort, 0)

        _BehaviorHnd.UserPrompt = ""
        _BehaviorHnd.ExtraPrompt = ""
        ' Errors during cleanup are ignored, so the user options are still saved and the flags
        ' still reset.
        Try
            ' unhook command events
            If Me._CmdDefinition.DoDialog Or Me._CmdDefinition.DoCommandBar Then
                Me.RemoveAllDialogs()
            End If
            ToolBaseFunctions.SetStatusBar(_SEApp, "")

            Me.RemoveAllHandlers(Me._CmdDefinition.DoDialog, CmdDefinition.DoMouseEvents, CmdDefinition.DoKeyboardEvents)


        Catch ex As Exception
        End Try

        'new 19.06.2014 SAVE the private changes of the toolOptions
        _MyOptions.SaveMyUserChanges()
        Me._IsDeactivated = False
        Me._IsStarted = False

    End Sub


    Private Sub CmdIdleHandler(ByVal lCount As Integer, ByRef pbMore As Boolean)

        If IsDeactivated Then Return

        '' Command is Idle this method is called repeatedly while Command is idle
        ''If DialogBar or CommandBar is used, form must be restored and to top
        '' Justlike Forms to be on top, if the window is active 

        If Me.CmdDefinition.DoDialog AndAlso Me.ActiveDialog IsNot Nothing AndAlso Me.ActiveDialog.DialogFloating Then
            If _SEApp.WindowState = WindowState.WdwStateMinimize Then
                Me.FormSwitchDisplay(False)
            Else
                Me.FormSwitchDisplay(True)
                Me.FormToTop()
            End If
        ElseIf Me.CmdDefinition.DoCommandBar Then
            If _SEApp.WindowState = WindowState.WdwStateMinimize Then
                Me.FormSwitchDisplay(False)
            Else
                Me.FormToTop()
            End If
        End If


    End Sub

    Private Sub CmdKeyPressHandler(ByRef KeyAscii As Short)
        '' press ESC key to start Exit module. wait for RET key to complete exit
        Dim r As BehaviorHandler.EStateResult

        r = Me._BehaviorHnd.ToolCommandBehavior.KeyPressFunction(_BehaviorHnd, KeyAscii)
        ' The result is tested as a number. Zero leaves the command running, NotImplemented only
        ' shows a message, and any other value ends the command.
        If r Then
            If r = BehaviorHandler.EStateResult.NotImplemented Then
                MsgBox("this key press is no implemented")
            Else
                ''other cases
                _SECommand.Done = True
                'If not in test mode "ESC" terminated the command
                If Me._TestMode Then Me.CmdTerminateHandler()

            End If
        End If

    End Sub

    Private Sub MouseClickHandler(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object)

        Dim r As BehaviorHandler.EStateResult

        r = Me._BehaviorHnd.ToolCommandBehavior.MouseClickFunction(_BehaviorHnd, sButton, sShift, dX, dY, dZ, lKeyPointType, pGraphicDispatch)
        ' Same result rule as for key presses.
        If r Then
            If r = BehaviorHandler.EStateResult.NotImplemented Then
                MsgBox("this mouse click is no implemented")
            Else
                'other cases
                _SECommand.Done = True
                'If not in test mode "Mouse" terminated the command
                If Me._TestMode Then Me.CmdTerminateHandler()
            End If
        End If
    End Sub

    Private Sub MouseDownHandler(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object)
        'as ENTER is expected as 2nd click -->do nothing
    End Sub

    Private Sub MouseDragHandler(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object, ByVal DragState As Short, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object)
        Dim r As BehaviorHandler.EStateResult

        ' Only drag state 2 is passed on. The drag start is taken from the mouse's last down
        ' event.
        If DragState = 2 Then
            r = Me._BehaviorHnd.ToolCommandBehavior.MouseDragFunction(_BehaviorHnd, sButton, sShift, _SEMouse.LastDownEventX, _SEMouse.LastDownEventY, _SEMouse.LastDownEventZ, dX, dY, dZ, lKeyPointType, pGraphicDispatch)
            If r Then
                If r = BehaviorHandler.EStateResult.NotImplemented Then
                    MsgBox("this mouse drag is no implemented")
                Else
                    'other cases
                    _SECommand.Done = True
                    'If not in test mode "Mouse" terminated the command
                    If Me._TestMode Then Me.CmdTerminateHandler()
                End If
            End If
        End If

    End Sub


#Region "helper classes"
    ''' <summary>
    ''' Pairs a dialog type with its form. Form stays Nothing until CreateForms creates an instance
    ''' of the type.
    ''' </summary>
    Public Class DialogInformation
        Inherits IDialog.DialogDisplayInformation
        Private _DType As System.Type
        Private _Form As System.Windows.Forms.Form

        Sub New(ByVal DialogType As System.Type)
            MyBase.New()
            _DType = DialogType
        End Sub

        ReadOnly Property DialogType() As System.Type
            Get
                Return _DType
            End Get
        End Property

        Public Property Form() As System.Windows.Forms.Form
            Get
                Return _Form
            End Get
            Set(ByVal Value As System.Windows.Forms.Form)
                _Form = Value
            End Set
        End Property
    End Class

#End Region

End Class

''' <summary>
''' Holds both the ribbon button description and the runtime settings of one command.
''' </summary>
Friend Class CommandDefinition
    Inherits ToolInterfaceInfo


    ''' <summary>
    ''' The command ID can only be set here.
    ''' </summary>
    Friend Sub New(ByVal id As Integer)
        _CommandID = id
    End Sub

    Private _CommandID As Integer = 0

    Friend ReadOnly Property CommandID() As Integer
        Get
            CommandID = _CommandID
        End Get
    End Property

    Private _Behavior As CommandBehavior

    ''' <summary>
    ''' Nothing makes DoInit use StandardCommandBehavior.
    ''' </summary>
    Friend Property Behavior() As CommandBehavior
        Get
            Behavior = _Behavior
        End Get
        Set(ByVal Value As CommandBehavior)
            _Behavior = Value
        End Set
    End Property

    ''' <summary>
    ''' While True, an Error or Abort result from a step does not call TerminateCommand.
    ''' </summary>
    Private _RunAndTerminate As Boolean = True

    ''' <summary>
    ''' Tells that the command is called like Ribbon.CmdButtonClick(_ToolCmdDef.CommandID)
    ''' and exit at the end of the routine. Default to True
    ''' </summary>
    ''' <value></value>
    Friend Property RunAndTerminate() As Boolean
        Get
            RunAndTerminate = _RunAndTerminate
        End Get
        Set(ByVal Value As Boolean)
            _RunAndTerminate = Value
        End Set
    End Property


    Private _DoMouseEvents As Boolean = False

    ''' <summary>
    ''' Define that the command has installed mouse events
    ''' and must be so managed in the eventual active processes.
    ''' </summary>
    ''' <value></value>
    Friend Property DoMouseEvents() As Boolean
        Get
            DoMouseEvents = _DoMouseEvents
        End Get
        Set(ByVal Value As Boolean)
            _DoMouseEvents = Value
        End Set
    End Property

    Private _DoKeyboardEvents As Boolean = False

    ''' <summary>
    ''' Define that the command has installed keyboard events
    ''' and must be so managed in the eventual active processes.
    ''' </summary>
    ''' <value></value>
    Friend Property DoKeyboardEvents() As Boolean
        Get
            DoKeyboardEvents = _DoKeyboardEvents
        End Get
        Set(ByVal Value As Boolean)
            _DoKeyboardEvents = Value
        End Set
    End Property

    ''' <summary>
    ''' Controls both dialog creation in DoInit and the form show and hide calls in DoTransition.
    ''' </summary>
    Private _DoDialog As Boolean = False

    ''' <summary>
    ''' Define that the command has forms to initialize
    ''' </summary>
    ''' <value></value>
    Friend Property DoDialog() As Boolean
        Get
            DoDialog = _DoDialog
        End Get
        Set(ByVal Value As Boolean)
            _DoDialog = Value
        End Set
    End Property

    ''' <summary>
    ''' Each type must derive from Form and have a parameterless constructor: DoInit creates it with
    ''' Activator.CreateInstance and casts it to Form. If DoDialog is True, this list must not be
    ''' set to Nothing.
    ''' </summary>
    Private _DialogTypes As Generic.List(Of Type) = New Generic.List(Of Type)

    ''' <summary>
    ''' list of the windows forms to initialize as type
    ''' </summary>
    ''' <value></value>
    Friend Property DialogTypes() As Generic.List(Of Type)
        Get
            DialogTypes = _DialogTypes
        End Get
        Set(ByVal Value As Generic.List(Of Type))
            _DialogTypes = Value
        End Set
    End Property

    Private _DialogFloating As Boolean = False

    ''' <summary>
    ''' Area to initialize a list of the forms to show
    ''' </summary>
    ''' <value></value>
    Friend Property DialogFloating() As Boolean
        Get
            DialogFloating = _DialogFloating
        End Get
        Set(ByVal Value As Boolean)
            _DialogFloating = Value
        End Set
    End Property


End Class

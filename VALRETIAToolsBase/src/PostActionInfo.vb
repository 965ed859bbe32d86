''' <summary>
''' Records which command id was active at activation, so that a post action can be matched to that
''' command.
''' </summary>
Public Class PostActionInfo

    ''save the previous action (temporary collector)
    ''This is the commandId, which is executed and invokes 
    ''a postAction
    Private _ActiveId As Integer
    ''Save the CommandId for which 
    ''ths PostActioninfo is valid
    Private _MyId As Integer

    Private _DoPostAction As Boolean

    Public Overrides Function ToString() As String
        Return IIf(_MyId = 0, String.Format("No PostAction for {0}", _MyId), String.Format("PostAction for {0}", _MyId)).ToString
    End Function
    Public Sub New()
        Me.DoPostAction = False
    End Sub

    Public Sub BeforeCommandRun(ByVal CommandId As Integer)
        _ActiveId = CommandId
    End Sub

    ''' <summary>
    ''' Called on every activation. It copies the id last recorded by BeforeCommandRun.
    ''' </summary>
    Public Sub ActivateActions()
        _MyId = _ActiveId
    End Sub

    ''' <summary>
    ''' 0 means no command, which IsPostActionsNeeded never treats as a match.
    ''' </summary>
    Public Overridable Sub ClearActions()
        _MyId = 0
        Me.DoPostAction = False
    End Sub


    ''' <summary>
    ''' This function is used to test if a PostAction is needed for Execution or not
    ''' Can be overriden in derived classes
    ''' </summary>
    ''' <param name="LastCommandID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function IsPostActionsNeeded(ByVal LastCommandID As Integer) As Boolean
        ' True only when an id has been recorded and it equals LastCommandID. An id of 0 never
        ' matches.
        Return ((_MyId <> 0) And (_MyId = LastCommandID))
    End Function

    ''' <summary>
    ''' Indicate if a Postaction should be done or not
    ''' When TRUE, the derived class function IsPostActionsNeeded shall be called when a command is started.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DoPostAction() As Boolean
        Get
            Return _DoPostAction
        End Get
        Set(ByVal value As Boolean)
            _DoPostAction = value
        End Set
    End Property


End Class

''' <summary>
''' Holds both the ribbon button description and the runtime settings of one command.
''' </summary>
Public Class CommandDefinition
    Inherits ToolInterfaceInfo

    Private _CommandID As Integer = 0

    ''' <summary>
    ''' The command ID can only be set here.
    ''' </summary>
    Public Sub New(ByVal id As Integer)
        _CommandID = id
    End Sub

    Public ReadOnly Property CommandID() As Integer
        Get
            Return _CommandID
        End Get
    End Property

    ''' <summary>
    ''' Section of the command's texts in the language file: "Cmd1" for command 0, and so on
    ''' (keys like "Cmd1.CmdText").
    ''' </summary>
    Public ReadOnly Property CommandNLSSection() As String
        Get
            Return "Cmd" & (_CommandID + 1).ToString
        End Get
    End Property

    ''' <summary>
    ''' Nothing makes the BehaviorHandler use a StandardCommandBehavior.
    ''' </summary>
    Public Property Behavior As StandardCommandBehavior

    ''' <summary>
    ''' The command runs once and ends (no dialog or command bar). Default True.
    ''' </summary>
    Public Property RunAndTerminate As Boolean = True

    ''' <summary>
    ''' The command gets the mouse events of its Solid Edge command.
    ''' </summary>
    Public Property DoMouseEvents As Boolean = False

    ''' <summary>
    ''' The command gets the key press events of its Solid Edge command.
    ''' </summary>
    Public Property DoKeyboardEvents As Boolean = False

    ''' <summary>
    ''' The command has forms (DialogTypes) to create and show.
    ''' </summary>
    Public Property DoDialog As Boolean = False

    ''' <summary>
    ''' The command shows the floating command bar.
    ''' </summary>
    Public Property DoCommandBar As Boolean = False

    ''' <summary>
    ''' Each type must derive from Form, implement IDialog and have a parameterless constructor.
    ''' </summary>
    Public Property DialogTypes As List(Of Type) = New List(Of Type)

    Public Property DialogFloating As Boolean = False

End Class

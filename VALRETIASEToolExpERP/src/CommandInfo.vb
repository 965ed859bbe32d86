''' <summary>
''' One command of the tool (used by ToolCommands and SECommand):
''' its button texts (ToolsBase's ToolInterfaceInfo), how it runs (run and terminate, dialogs, mouse and
''' keyboard events) and its step controller.
''' </summary>
Friend Class CommandInfo
    Inherits VALRETIA.ToolsBase.ToolInterfaceInfo

    Private _Index As Integer
    Private _Parent As ToolCommands

    Public Sub New(ByVal index As Integer, ByVal parent As ToolCommands)
        _Index = index
        _Parent = parent
    End Sub

    Public ReadOnly Property Index As Integer
        Get
            Return _Index
        End Get
    End Property

    Public ReadOnly Property Parent As ToolCommands
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>The command does its whole work when it is activated.</summary>
    Public Property RunAndTerminate As Boolean

    Public Property ToolSteps As CmdStepController

    Public Property DoMouseEvents As Boolean
    Public Property DoKeyboardEvents As Boolean

    ''' <summary>The dialogs of the command (none for the export).</summary>
    Public ReadOnly Property Dialogs As New List(Of Form)

    Public ReadOnly Property HasDialog As Boolean
        Get
            Return Dialogs.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Hides the dialogs (the application window is minimized) or shows them again.
    ''' </summary>
    Public Sub DialogToTop(ByVal Hide As Boolean)
        For Each dlg As Form In Dialogs
            If dlg Is Nothing Then Continue For
            If Hide Then
                dlg.Hide()
            ElseIf Not dlg.Visible Then
                dlg.Show()
            End If
        Next
    End Sub

End Class

Imports System.Collections.ObjectModel

''' <summary>
''' The command list, the environment mapping and the running command of the tool. The one command
''' shows the drawing finder dialog while the Solid Edge command is active and ends the command when
''' the dialog closes; the drafts it queued are opened afterwards (VALRETIATool.AfterCommandRun).
''' </summary>
Friend Class ToolCommands
    Private _CommandDefinitions As List(Of ToolInterfaceInfo)
    Private _Environments As List(Of EnvCommands)
    Private _HelpFile As String = ""
    Private WithEvents _SECommand As SolidEdgeFramework_VALRETIA.Command
    Private _Dialog As FrmDrawingFinder

    Public Sub New()
        _CommandDefinitions = InitCommandList()
        _Environments = InitEnvironmentList()
    End Sub

    Private Function InitCommandList() As List(Of ToolInterfaceInfo)
        Dim list As New List(Of ToolInterfaceInfo)
        ' One command, index 0; its language keys start at 1 ("Cmd1.cmdText" ...).
        For i As Integer = 0 To 0
            Dim rc As Integer
            Dim key As String = String.Format("Cmd{0}.", i + 1)
            Dim Cmd As New ToolInterfaceInfo
            With Cmd
                .CommandText = VALRETIATool.ToolNls.GetNLString(key & "cmdText", rc)
                .CommandToolTip = VALRETIATool.ToolNls.GetNLString(key & "CmdToolTip", rc)
                .CommandGroup = VALRETIATool.ToolNls.GetNLString(key & "CmdGroup", rc)
                .CommandIcon = VALRETIATool.ToolNls.GetNLString(key & "CmdIcon", rc)
                .CommandStyle = VALRETIATool.ToolNls.GetNLInt(key & "CmdStyle", rc)
                .CommandStatusText = VALRETIATool.ToolNls.GetNLString(key & "CmdStatusText", rc)
            End With
            list.Add(Cmd)
        Next
        Return list
    End Function

    Private Function InitEnvironmentList() As List(Of EnvCommands)
        ' Lowercased because GetEnvironmentCommands lowercases its argument before comparing.
        Dim list As New List(Of EnvCommands)
        For Each catid As String In {"{26618396-09D6-11d1-BA07-080036230602}", ' part
                                     "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}", ' sync part
                                     "{26618398-09D6-11D1-BA07-080036230602}", ' sheet metal
                                     "{9CBF2809-FF80-4dbc-98F2-B82DABF3530F}", ' sync sheet metal
                                     "{26618395-09D6-11d1-BA07-080036230602}", ' assembly
                                     "{2C3C2A72-3A4A-471d-98B5-E3A8CFA4A2BF}"} ' sync assembly
            list.Add(New EnvCommands With {.Catid = catid.ToLower, .CommandIDs = New Collection(Of Integer) From {0}})
        Next
        Return list
    End Function

    Friend ReadOnly Property CommandDefinitions() As List(Of ToolInterfaceInfo)
        Get
            Return _CommandDefinitions
        End Get
    End Property

    Friend ReadOnly Property Environments() As List(Of EnvCommands)
        Get
            Return _Environments
        End Get
    End Property

    Public Property HelpFile() As String
        Get
            Return _HelpFile
        End Get
        Set(ByVal value As String)
            _HelpFile = value
        End Set
    End Property

    ''' <summary>
    ''' Starts the Solid Edge command; a command still running is ended first.
    ''' </summary>
    Public Sub StartCommand(ByVal CmdID As Integer)
        If CmdID < 0 Or CmdID > _CommandDefinitions.Count - 1 Then
            MsgBox("command not implemented " & CmdID.ToString)
            Exit Sub
        End If
        If VALRETIATool.SEApplication Is Nothing Then Exit Sub
        TerminateCommand()
        ' Assigning the WithEvents field connects the Activate and Terminate handlers below.
        _SECommand = VALRETIATool.SEApplication.CreateCommand(SolidEdgeFramework_VALRETIA.SeCmdType.igCommandFormShow)
        _SECommand.Start()
    End Sub

    Public Sub TerminateCommand()
        If _SECommand IsNot Nothing Then
            _SECommand.Done = True
            _SECommand = Nothing
        End If
    End Sub

    Private Sub Cmd_Activate() Handles _SECommand.Activate
        If _Dialog IsNot Nothing Then Exit Sub
        Try
            _Dialog = New FrmDrawingFinder
            _Dialog.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, ToolBase.MY_SHORT_NAME)
        Finally
            If _Dialog IsNot Nothing Then _Dialog.Dispose()
            _Dialog = Nothing
        End Try
        ' The dialog is closed: the command is done.
        TerminateCommand()
    End Sub

    Private Sub Cmd_Terminate() Handles _SECommand.Terminate
        If _Dialog IsNot Nothing Then _Dialog.Close()
    End Sub

End Class

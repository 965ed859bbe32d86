''' <summary>
''' The Solid Edge command of the General Tolerance tool and its window frmMain (DimEdit's pattern):
''' Activate shows the window with MainNLS, SEAppl and SECmd set, Deactivate hides it, Terminate
''' closes it.
''' </summary>
Friend Class ToolCommands
    Private WithEvents m_SECommand As SolidEdgeFramework_VALRETIA.Command
    Dim _Form As frmMain
    Dim _IsDeactivated As Boolean = False
    Dim _Closing As Boolean = False

    Public Sub StartCommand(CmdID As Integer)
        _IsDeactivated = False
        If VALRETIATool.SEApplication Is Nothing Then Exit Sub
        m_SECommand = VALRETIATool.SEApplication.CreateCommand(2)
        m_SECommand.Start()
    End Sub
    Public Sub TerminateCommand()
        If m_SECommand IsNot Nothing Then m_SECommand.Done = True
    End Sub
    Private Sub Cmd_Activate() Handles m_SECommand.Activate
        Try
            If _Form Is Nothing Then
                _Form = New frmMain
                _Form.MainNLS = VALRETIATool.ToolNls
                _Form.SEAppl = VALRETIATool.SEApplication
                _Form.SECmd = m_SECommand
            End If
            _IsDeactivated = False
            _Form.Show()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub Cmd_Deactivate() Handles m_SECommand.Deactivate
        If _Form IsNot Nothing Then _Form.Hide()
        _IsDeactivated = True
    End Sub
    Private Sub Cmd_Terminate() Handles m_SECommand.Terminate
        If _Form Is Nothing Or _Closing Then Exit Sub
        _Closing = True
        Try
            ' A window that closes itself has already dropped its MainNLS and is ending the
            ' command from its FormClosing: it finishes closing on its own.
            If _Form.MainNLS IsNot Nothing Then
                _Form.Close()
                _Form.Dispose()
            End If
        Finally
            _Form = Nothing
            _Closing = False
            _IsDeactivated = False
        End Try
    End Sub
    Private Sub Cmd_Idle(ByVal lCount As Integer, ByRef pbMore As Boolean) Handles m_SECommand.Idle
        If _IsDeactivated Or _Form Is Nothing Then Exit Sub
        If Not GenTolFunctions.Config.Data.FormFloating Then Exit Sub
        If VALRETIATool.SEApplication.WindowState = 1 Then
            _Form.Hide()
        ElseIf Not _Form.Visible Then
            _Form.Show()
        End If
    End Sub
End Class

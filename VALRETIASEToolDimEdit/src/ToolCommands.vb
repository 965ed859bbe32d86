' Drives one interactive host command and ties the FrmMainGroups window to that command's events:
' Activate creates or reuses the form and shows it, Deactivate hides it, Terminate disposes it,
' and Idle shows or hides it to follow the host window. _IsDeactivated is shared by these handlers
' so that Idle does not show a form that Deactivate has just hidden.
Imports SolidEdgeFramework_VALRETIA

Friend Class ToolCommands
    Dim _CommandID As Integer = -1
    Friend ReadOnly Property ToolSECommand As SolidEdgeFramework_VALRETIA.Command
        Get
            Return m_SECommand
        End Get
    End Property
    Private WithEvents m_SECommand As SolidEdgeFramework_VALRETIA.Command
    Dim _GroupsForm As FrmMainGroups
    Dim _IsDeactivated As Boolean = False
    Public Sub StartCommand(CmdID As Integer)
        _IsDeactivated = False
        If VALRETIATool.SEApplication Is Nothing Then
            ' With no host application, no command is created and the id resets to -1.
            _CommandID = -1
            Exit Sub
        End If
        _CommandID = CmdID
        m_SECommand = VALRETIATool.SEApplication.CreateCommand(2)
        m_SECommand.Start()
    End Sub
    Public Sub TerminateCommand()
        _IsDeactivated = False
        If m_SECommand IsNot Nothing Then m_SECommand.Done = True
        ' The field is cleared before the COM release, so no later call reaches the released
        ' object through it.
        Dim cmd As SolidEdgeFramework_VALRETIA.Command = m_SECommand
        m_SECommand = Nothing
        ToolBase.ReleaseCOM(cmd)
    End Sub
    Public Sub FormToTop(Hide As Boolean)
        If _GroupsForm IsNot Nothing And VALRETIATool.ToolOptions.PrivateConfig.FormFloating Then
            If Hide = True Then
                _GroupsForm.Hide()
            Else
                _GroupsForm.Show()
                If _GroupsForm.DisableFormToTop = False Then
                    ' Turning TopMost on and then off brings the floating form to the front
                    ' without keeping it above other windows.
                    _GroupsForm.TopMost = True
                    _GroupsForm.TopMost = False
                End If
            End If
        End If
    End Sub
    Private Sub Cmd_Activate() Handles m_SECommand.Activate
        Try
            If _GroupsForm Is Nothing Then
                _GroupsForm = New FrmMainGroups
            End If
            _GroupsForm.SECmd = m_SECommand
            _GroupsForm.PrivateOptions = VALRETIATool.ToolOptions.PrivateConfig
            _IsDeactivated = False
            _GroupsForm.Show()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        _IsDeactivated = False
    End Sub
    Private Sub Cmd_Deactivate() Handles m_SECommand.Deactivate
        _GroupsForm.Hide()
        _IsDeactivated = True
    End Sub
    Private Sub Cmd_Terminate() Handles m_SECommand.Terminate
        ' The form is disposed and dropped here, so the next Activate builds a new one.
        _GroupsForm.Close()
        _GroupsForm.SECmd = Nothing
        _GroupsForm.Dispose()
        _GroupsForm = Nothing
        _IsDeactivated = False
    End Sub
    Private Sub Cmd_Idle(ByVal lCount As Integer, ByRef pbMore As Boolean) Handles m_SECommand.Idle
        If _IsDeactivated = False Then
            ' A host window state of 1 hides the form and any other state shows it, and FormToTop
            ' only acts on an existing floating form.
            If VALRETIATool.SEApplication.WindowState = 1 Then
                FormToTop(True)
            Else
                FormToTop(False)
            End If
        End If
    End Sub
End Class

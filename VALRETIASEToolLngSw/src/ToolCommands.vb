''' <summary>
''' Builds and runs the tool's commands. The constructor creates one CommandDefinition, whose texts
''' are read from NLS keys such as Cmd1.cmdText, and a table that maps each host environment catid
''' to command IDs. StartCommand keeps at most one started CommandHandler in _RunningCommand, ending
''' the current one before a new one begins. _PreviousCommand holds the old handler only while it
''' terminates. VALRETIATool queries this class for definitions, environments and activation state.
''' </summary>
Friend Class ToolCommands
    Private _CommandDefinitions As List(Of CommandDefinition)
    Private _Environments As List(Of EnvCommands)
    Private _RunningCommand As CommandHandler = Nothing
    Private _PreviousCommand As CommandHandler = Nothing
    Private _HelpFile As String
    Private _TestActivation As Boolean

    Private Function InitCommandList() As List(Of CommandDefinition)
        Dim Found As Boolean = False
        InitCommandList = New List(Of CommandDefinition)
        ' Turning activation testing on makes VALRETIATool.GetUpdatedUICommand ask GetActivation
        ' instead of always enabling.
        TestActivation = True 'enable test
        Dim Cmd As CommandDefinition
        ' Builds exactly one command, index 0. Its NLS keys use index plus 1, so they start with
        ' "Cmd1."
        For i As Integer = 0 To 0
            Cmd = New CommandDefinition(i)
            With Cmd
                .CommandText = GetLangText(i, "cmdText", Found)
                .CommandToolTip = GetLangText(i, "CmdToolTip", Found)
                .CommandGroup = GetLangText(i, "CmdGroup", Found)
                .CommandIcon = GetLangText(i, "CmdIcon", Found)
                .CommandStyle = GetLangInt(i, "CmdStyle", Found)
                .CommandStatusText = GetLangText(i, "CmdStatusText", Found)
            End With
            InitCommandList.Add(Cmd)
        Next i
        ' command 1:
        InitCommandList.Item(0).RunAndTerminate = False
        InitCommandList.Item(0).Behavior = New ToolBehavior_SwitchLayer
        InitCommandList.Item(0).DoDialog = True
        InitCommandList.Item(0).DialogTypes.Add(GetType(LngSelect))
        InitCommandList.Item(0).DialogFloating = False
    End Function

    Private Function InitEnvironmentList() As List(Of EnvCommands)
        InitEnvironmentList = New List(Of EnvCommands)
        ' Catids are stored lowercase so that GetEnvironmentCommands matches them after
        ' lowercasing the host's value. Each environment offers only command ID 0.
        InitEnvironmentList.Add(New EnvCommands With {.Catid = "{08244193-B78D-11D2-9216-00C04F79BE98}".ToLower, .CommandIDs = New System.Collections.ObjectModel.Collection(Of Integer) From {0}}) 'part
        InitEnvironmentList.Add(New EnvCommands With {.Catid = "{F6031120-7D99-48a7-95FC-EEE8038D7996}".ToLower, .CommandIDs = New System.Collections.ObjectModel.Collection(Of Integer) From {0}}) ' assembly
        InitEnvironmentList.Add(New EnvCommands With {.Catid = "{8DBC3B5F-02D6-4241-BE96-B12EAF83FAE6}".ToLower, .CommandIDs = New System.Collections.ObjectModel.Collection(Of Integer) From {0}}) 'draft


        Return InitEnvironmentList
    End Function
    Private Function GetLangText(ByVal index As Integer, ByVal name As String, ByRef FoundError As Boolean) As String
        Dim rc As Integer
        ' Example: index 0 with name "CmdToolTip" gives the key "Cmd1.CmdToolTip".
        Dim LngKey As String = String.Format("Cmd{0}.{1}", (index + 1).ToString, name)
        Dim Text As String = VALRETIATool.ToolNls.GetNLString(LngKey, rc)
        ' VB's Or does not short-circuit, so the error box appears for every failed key.
        ' FoundError stays True once it is set.
        FoundError = FoundError Or ShowLangFileError(rc, LngKey) 'hier side effect
        Return Text
    End Function
    Private Function GetLangInt(ByVal index As Integer, ByVal name As String, ByRef FoundError As Boolean) As Integer
        Dim rc As Integer
        Dim LngKey As String = String.Format("Cmd{0}.{1}", (index + 1).ToString, name)
        Dim Number As Integer = VALRETIATool.ToolNls.GetNLInt(LngKey, rc)
        FoundError = FoundError Or ShowLangFileError(rc, LngKey) 'hier side effect
        Return Number
    End Function
    ''' <summary>
    ''' Returns True and shows a message box for any nonzero NLS return code; a code of 0 returns
    ''' False silently.
    ''' </summary>
    Private Function ShowLangFileError(ByVal RC As Integer, ByVal Tip As String)
        Dim FoundError As Boolean = False
        Dim errtext As String = ""
        If RC <> 0 Then
            If RC = 1 Then
                errtext = "Key: " & Tip & " not found"
            ElseIf RC = 2 Then
                errtext = "Substitute error: " & Tip
            ElseIf RC = 3 Then
                errtext = "Value error: " & Tip
            End If
            MsgBox(errtext, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "LngSw")
            FoundError = True
        End If
        Return FoundError
    End Function
    Public Sub New()

        _CommandDefinitions = InitCommandList()
        _Environments = InitEnvironmentList()
    End Sub
    Friend ReadOnly Property CommandDefinitions() As List(Of CommandDefinition)
        Get
            Return _CommandDefinitions
        End Get
    End Property
    Friend ReadOnly Property Environments As List(Of EnvCommands)
        Get
            Return _Environments
        End Get
    End Property


    ''' <summary>
    ''' Returns a handler only if it has actually started, so callers never see one that is half set
    ''' up or already ended.
    ''' </summary>
    Friend ReadOnly Property CurrentCommand() As CommandHandler
        Get
            If _RunningCommand Is Nothing Then
                Return Nothing
            Else
                If _RunningCommand.IsStarted Then
                    Return _RunningCommand
                Else
                    Return Nothing
                End If
            End If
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
    Public Property TestActivation As Boolean
        Get
            Return _TestActivation
        End Get
        Set(value As Boolean)
            _TestActivation = value
        End Set
    End Property
    Public Sub StartCommand(ByVal CmdID As Integer)
        ' Valid IDs run from 0 to Count minus 1. With one definition, only 0 is accepted.
        If CmdID < 0 Or CmdID > _CommandDefinitions.Count - 1 Then
            MsgBox("command not implemented " & CmdID.ToString)
            Exit Sub
        End If
        ' A started command is ended first. Dialog removal errors are ignored so that termination
        ' still happens.
        If _RunningCommand IsNot Nothing AndAlso _RunningCommand.IsStarted Then
            If _RunningCommand.CmdDefinition.DoDialog Then
                Try
                    _RunningCommand.RemoveAllDialogs()
                Catch ex As Exception
                End Try
            End If
            _PreviousCommand = _RunningCommand
            ' _RunningCommand is cleared before TerminateCommand runs, so CurrentCommand returns
            ' Nothing while the old handler shuts down.
            _RunningCommand = Nothing ' wenn zu schnell wird
            _PreviousCommand.TerminateCommand()
        End If
        _RunningCommand = New CommandHandler(Me)
        _RunningCommand.StartCommand(_CommandDefinitions.Item(CmdID))
    End Sub

    ''' <summary>
    ''' Does nothing unless a started command exists. Both references are cleared afterwards, so a
    ''' later StartCommand begins from an empty state.
    ''' </summary>
    Public Sub TerminateCommand()
        If _RunningCommand Is Nothing Then Exit Sub
        If _RunningCommand.IsStarted Then
            If _PreviousCommand IsNot Nothing Then
                If _PreviousCommand.IsStarted Then
                    MsgBox("Error command is still running")
                End If
            End If
            _PreviousCommand = _RunningCommand
            _RunningCommand.TerminateCommand()
            _RunningCommand = Nothing
            _PreviousCommand = Nothing
        End If
    End Sub
    ''' <summary>
    ''' With testing off, every command is enabled. With it on, only CmdSwitchLayer returns 1 and
    ''' any other ID returns 0.
    ''' </summary>
    Public Function GetActivation(ByVal CmdId As Integer, ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application) As Integer
        If Not TestActivation Then
            Return 1
        End If
        Select Case CmdId
            Case CommandId.CmdSwitchLayer
                Return 1
            Case Else
                Return 0
        End Select
    End Function


End Class

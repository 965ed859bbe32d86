' Keeps a list of command definitions and runs a single CommandHandler at a time, chosen by its
' index in that list. StartCommand checks the ID against the definitions list and stops any
' started handler, removing its dialogs first when its definition uses a dialog or command bar. It
' then builds a fresh handler and starts it with the chosen definition. CurrentCommand shows the
' running handler only while it reports itself started, and TerminateCommand stops that handler
' and clears both handler fields.
Imports SolidEdgeFramework_VALRETIA
Imports VALRETIA.Framework.Text

Public MustInherit Class ToolCommandsBase

  Protected _CommandDefinitions As List(Of CommandDefinition)
  Protected _Environments As List(Of EnvCommands)
  ''' <summary>
  ''' _RunningCommand holds the handler created by the last StartCommand; _PreviousCommand keeps the
  ''' handler StartCommand last stopped until TerminateCommand clears it.
  ''' </summary>
  Private _RunningCommand As CommandHandler = Nothing
  Private _PreviousCommand As CommandHandler = Nothing
  Private _BaseDirectory As String
  Private _HelpFile As String
  Private _TestActivation As Boolean
  Private _ToolPostActionInfo As PostActionInfo

  Public Sub New()
    _BaseDirectory = ToolBaseFunctions.GetBaseDirectory(My.Application.Info.DirectoryPath)
    _CommandDefinitions = New List(Of CommandDefinition)
    _Environments = New List(Of EnvCommands)
    ToolPostActionInfo = New PostActionInfo
  End Sub

  Public ReadOnly Property CommandDefinitions() As List(Of CommandDefinition)
    Get
      Return _CommandDefinitions
    End Get
  End Property

  Public ReadOnly Property Environments() As List(Of EnvCommands)
    Get
      Return _Environments
    End Get
  End Property

  Public ReadOnly Property CurrentCommand() As CommandHandler
    Get

      ' A handler whose IsStarted is False is reported as Nothing, so callers only see a live
      ' command.
      If _RunningCommand Is Nothing Then
        Return Nothing
      ElseIf _RunningCommand.IsStarted Then
        Return _RunningCommand
      Else
        Return Nothing
      End If

    End Get
  End Property

  Public ReadOnly Property BaseDirectory() As String
    Get
      Return _BaseDirectory
    End Get
  End Property


  Public Property HelpFile() As String
    Set(value As String)
      _HelpFile = value
    End Set
    Get
      Return _HelpFile
    End Get
  End Property

  Public Property TestActivation() As Boolean
    Set(value As Boolean)
      _TestActivation = value
    End Set
    Get
      Return _TestActivation
    End Get
  End Property

  Public Property ToolPostActionInfo() As PostActionInfo
    Set(value As PostActionInfo)
      _ToolPostActionInfo = value
    End Set
    Get
      Return _ToolPostActionInfo
    End Get
  End Property

  Public Sub StartCommand(ByVal CmdID As Integer, ByVal SEAppl As Application, ByVal ToolNLS As NLS, ByVal ToolOptions As ToolOptions, ByVal TestMode As Boolean)
    Dim e As Exception

    ' Valid IDs run from 0 to Count-1, so with 3 definitions the ID 3 shows the message, and with
    ' an empty list every ID does.
    If (CmdID < 0) Or (CmdID > _CommandDefinitions.Count - 1) Then
      MsgBox("command not implemented " & CmdID.ToString)
    Else
      If Not _RunningCommand Is Nothing Then
        If _RunningCommand.IsStarted Then

          If _RunningCommand.CmdDefinition.DoDialog Or _RunningCommand.CmdDefinition.DoCommandBar Then
            Try
              _RunningCommand.RemoveAllDialogs()
            Catch ex As Exception
              e = ex
            End Try

          End If

          ' The old handler is detached before its TerminateCommand runs, so CurrentCommand
          ' returns Nothing while it shuts down.
          _PreviousCommand = _RunningCommand
          _RunningCommand = Nothing
          _PreviousCommand.TerminateCommand()

        End If
      End If

      ' Every start builds a new handler tied to this object and the caller's application, NLS and
      ' options; TestMode is set before StartCommand so the start runs in that mode.
      _RunningCommand = New VALRETIA.ToolsBase.CommandHandler(Me, SEAppl, ToolNLS, ToolOptions)
      _RunningCommand.TestMode = TestMode
      _RunningCommand.StartCommand(_CommandDefinitions(CmdID))

    End If
  End Sub

  Sub TerminateCommand()
    If _RunningCommand IsNot Nothing Then
      If _RunningCommand.IsStarted Then
        ' If the handler stopped earlier by StartCommand still reports started, the user is
        ' warned, but the current handler is terminated anyway.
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
    End If
  End Sub

  ''' <summary>
  ''' The default activation is 1 for every command ID; subclasses override this to decide per
  ''' command.
  ''' </summary>
  Public Overridable Function GetActivation(ByVal CmdId As Integer, ByVal SEAppl As Application) As Integer
    Return 1
  End Function

End Class

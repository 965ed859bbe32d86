' Keeps a list of host environments, keyed by lower-cased ID, and fills each one with the commands
' of the loaded tools, sorted into groups. Callers register environments with AddEnvironment
' first. They call SetupEnvironments only after the tools are initialized and licensed.
' SetupEnvironments asks each qualifying tool which command indexes it offers in each environment
' and passes them to AddCommands. AddCommands parses each command's group text into a group name,
' a group position and a command position, which decide where the command lands in the
' environment's sorted group list. The report methods only write the resulting structure to the
' log.
Imports System.Collections.ObjectModel
Imports VALRETIA.Framework

''' <summary>
''' This class collects all commands for an solidedge environment (ID, name, buttons, icons, ...)
''' </summary>
Class EnvironmentInfos

    Dim _logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    ''' <summary>
    ''' Backing store keyed by the lower-cased environment ID. Because it is a SortedList, index
    ''' access through Keys and Values follows sorted key order, not the order in which environments
    ''' were added.
    ''' </summary>
    Dim _SEEnvironmentInfos As New SortedList(Of String, EnvironmentInfo)

    Public Sub New()

    End Sub
    ReadOnly Property Count As Integer
        Get
            Count = _SEEnvironmentInfos.Count
        End Get
    End Property

    ''' <summary>
    ''' Adds one environment with the corresponnding ID AND NAME to the list
    ''' </summary>
    ''' <param name="EnvironmentName"></param>
    ''' <param name="EnvironmentID"></param>
    ''' <remarks></remarks>
    Sub AddEnvironment(EnvironmentName As String, EnvironmentID As String)
        ' The ID is lower-cased so that lookups through ContainsKey and Item, which also
        ' lower-case, match however the ID was spelled. Adding an existing ID again keeps the
        ' first entry and its name.
        Dim sID As String = EnvironmentID.ToLower
        If Not _SEEnvironmentInfos.ContainsKey(sID) Then
            Dim envInfo As New EnvironmentInfo()
            With envInfo
                .ID = sID
                .Name = EnvironmentName
            End With
            _SEEnvironmentInfos.Add(sID, envInfo)
            ' Each new environment starts with an empty integer-keyed group list, so that
            ' AddCommands can later add groups to it.
            _SEEnvironmentInfos.Item(sID).Groups = New SortedList(Of Integer, GroupInfo)
        End If

    End Sub
    Function ContainsKey(envKey As String) As Boolean
        Return (_SEEnvironmentInfos.ContainsKey(envKey.ToLower))
    End Function

    ''' <summary>
    ''' Throws if the key is not present, so GenerateEnvironmentCommands checks ContainsKey before
    ''' calling this.
    ''' </summary>
    Public Function Item(envKey As String) As EnvironmentInfo
        Return _SEEnvironmentInfos(envKey.ToLower)
    End Function
    ''' <summary>
    ''' Unlike ContainsKey and Item, these two access entries by position in sorted order. The keys
    ''' they return are already lower-case.
    ''' </summary>
    Public Function Keys(index As Integer) As String
        Return _SEEnvironmentInfos.Keys(index)
    End Function
    Public Function Values(index As Integer) As EnvironmentInfo
        Return _SEEnvironmentInfos.Values(index)
    End Function
    Public Sub SetupEnvironments(tools As SEAddinTools)
        _logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
        _logger.Info("SetupEnvironments...")

        Dim envKey As String
        For i = 0 To _SEEnvironmentInfos.Count - 1
            envKey = _SEEnvironmentInfos.Keys(i)
            _logger.Debug("Environment: " & _SEEnvironmentInfos.Values(i).ToString)
            For Tindex As Integer = 0 To tools.Count - 1
                Dim toolInfo As SEAddinToolInfo = tools.Values(Tindex)
                ' A tool is asked for commands only if it is initialized, enabled and licensed and
                ' has at least one command. A tool that returns Nothing for an environment adds
                ' nothing there.
                If toolInfo.IsInitialized AndAlso
                            (toolInfo.Enabled And
                            toolInfo.IsLicensed) AndAlso
                            toolInfo.Commands.Count > 0 Then
                    ' The tool's key in the tools list, not its loop position, is passed on, so
                    ' each stored command refers back to the right tool.
                    Dim VALRETIAToolIndex As Integer = tools.GetKey(Tindex)
                    Dim commands As Collection(Of Integer) = toolInfo.Tool.GetEnvironmentCommands(envKey)
                    If commands IsNot Nothing Then
                        Me.AddCommands(envKey, toolInfo, VALRETIAToolIndex, commands)
                    End If
                End If
            Next

        Next
        _logger.InfoFormat("End Setup Environments [{0}]", _SEEnvironmentInfos.Count)
    End Sub
    Private Sub AddCommands(environmentKey As String, toolInfo As SEAddinToolInfo, VALRETIAToolIndex As Integer, commands As Collection(Of Integer))
        Dim groupInfo As String
        For Each iCommandIndex In commands
            Dim groupPosition As Integer
            Dim CommandPosition As Integer
            groupInfo = GroupInfosFromCommandText(toolInfo.Groups(CShort(iCommandIndex)),
                   groupPosition, CommandPosition)
            ' AddGroupByKey returns the key under which the group is stored. The command is then
            ' added to that group at its parsed command position.
            Dim groupKey As Integer = Me._SEEnvironmentInfos(environmentKey).AddGroupByKey(groupPosition, groupInfo)
            Me._SEEnvironmentInfos(environmentKey).Groups(groupKey).AddCommandByKey(CommandPosition, VALRETIAToolIndex, iCommandIndex)
        Next
    End Sub
    ''' <summary>
    ''' Parses group text of the form name:groupPosition:commandPosition, where missing positions
    ''' default to 1. Example: "Export:3:2" gives Export, 3 and 2, "Export" gives Export, 1 and 1,
    ''' and ":4" gives Unknown and group position 4. The numeric parts are converted implicitly from
    ''' the split strings.
    ''' </summary>
    Private Function GroupInfosFromCommandText(commandGroupText As String, ByRef groupPosition As Integer, ByRef commandPosition As Integer) As String
        Dim groupName As String = ""
        Dim splitCommand$()
        groupPosition = 1
        commandPosition = 1
        splitCommand = commandGroupText.Split(":")
        If splitCommand.Length > 1 Then groupPosition = splitCommand(1)
        If splitCommand.Length > 2 Then commandPosition = splitCommand(2)
        groupName = splitCommand(0)
        If groupName = "" Then groupName = "Unknown"
        Return groupName
    End Function
    Public Sub ReportEnvironments1()
        _logger.Debug("----->Environments: " & _SEEnvironmentInfos.Count.ToString)
        For i = 0 To _SEEnvironmentInfos.Count - 1
            _logger.Debug("Environment: " & _SEEnvironmentInfos.Values(i).Name & ", ID: " & _SEEnvironmentInfos.Keys(i))
            _logger.Debug("Command count= " & _SEEnvironmentInfos(_SEEnvironmentInfos.Keys(i)).CommandCount.ToString)
            'groups
            For g = 0 To _SEEnvironmentInfos.Values(i).Groups.Count - 1
                _logger.Debug("Gruppe: " & _SEEnvironmentInfos.Values(i).Groups.Values(g).GroupName)
                For k = 0 To _SEEnvironmentInfos.Values(i).Groups.Values(g).CmdList.Count - 1
                    _logger.Debug("CMD: " & _SEEnvironmentInfos.Values(i).Groups.Values(g).CmdList.Values(k).ToString)
                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' Called from InitCommands in test mode. Each group is logged through its ToString, and its
    ''' commands are concatenated into one line with no separators.
    ''' </summary>
    Public Sub ReportEnvironments()
        _logger.Debug(String.Format("-----> Environments: {0} ", _SEEnvironmentInfos.Count))
        For Each envInfo As EnvironmentInfo In _SEEnvironmentInfos.Values
            _logger.Debug(String.Format("Environment: {0} ID: {1} (Command count={2})",
                                        envInfo.Name,
                                        envInfo.ID,
                                        envInfo.CommandCount))

            For Each groupInfo As GroupInfo In envInfo.Groups.Values

                Dim cs As String = ""
                For Each cmd In groupInfo.CmdList
                    cs = cs & cmd.ToString
                Next
                _logger.Debug(String.Format(" {0})", groupInfo))
                _logger.Debug(String.Format("  Commands: {0} ", cs))

            Next

        Next
    End Sub

End Class

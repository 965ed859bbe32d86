' Holds the add-in's command layout. Each EnvironmentInfo keeps a sorted list of GroupInfo, and
' each GroupInfo keeps a sorted list of CommandInfo, both keyed by the key actually assigned.
' AddGroupByKey and AddCommandByKey reuse an existing entry that matches by name or by combined
' tool/command ID. Otherwise they take the requested key, or the next free key above it, and
' record both the requested and the assigned key on the new entry.
Imports VALRETIA.Framework

''' <summary>
''' Ties a command to its tool, and keeps the key the tool asked for apart from the key
''' AddCommandByKey finally assigned.
''' </summary>
Friend Class CommandInfo
    Private _ToolID As Integer
    Private _CommandID As Short
    Private _ToolConfiguredKey As Integer
    Private _Key As Integer
    Private Sub New()
        ' require these to be initialized
    End Sub
    Public Sub New(ByVal thisToolID As Integer, thisCommandID As Integer, desiredKey As Integer)
        _ToolID = thisToolID
        _CommandID = CType(thisCommandID, Short)
        _ToolConfiguredKey = desiredKey
    End Sub
    Public ReadOnly Property ToolID() As Integer
        Get
            Return _ToolID
        End Get
    End Property
    Public ReadOnly Property CommandID() As Short
        Get
            Return _CommandID
        End Get
    End Property
    ''' <summary>
    ''' Combine tool and command ID to a single key
    ''' </summary>
    Public ReadOnly Property CombinedID() As Integer
        Get
            Return CombineCommandID(Me.ToolID, Me.CommandID)
        End Get
    End Property
    Public ReadOnly Property ToolConfiguredKey() As Integer
        Get
            Return _ToolConfiguredKey
        End Get
    End Property
    Public Property Key() As Integer
        Get
            Return _Key
        End Get
        Set(ByVal Value As Integer)
            _Key = Value
        End Set
    End Property
    Public Overrides Function ToString() As String
        Return String.Format("T{0} C{1} ({2}->{3})", ToolID, CommandID, ToolConfiguredKey, Key)
    End Function
    ''' <summary>
    ''' Packs tool and command into one number as tool*100 + command, so tool 3, command 7 gives
    ''' 307. Any negative tool index gives the negated command, so command 7 gives -7. Results are
    ''' distinct only while command indexes stay below 100: tool 1, command 105 and tool 2, command
    ''' 5 both give 205.
    ''' </summary>
    Private Function CombineCommandID(ByVal ToolIndex As Integer, ByVal CommandIndex As Integer) As Integer
        If ToolIndex < 0 Then
            ' what kinds of commands without tool ids?
            Return -CommandIndex
        End If

        Return (ToolIndex * 100) + CommandIndex
    End Function
End Class

Friend Class EnvironmentInfo
    Private _Name As String
    Private _ID As String
    ''' <summary>
    ''' Keyed by assigned group key, so iteration order follows those keys rather than insertion
    ''' order.
    ''' </summary>
    Friend Groups As SortedList(Of Integer, GroupInfo)
    Friend GroupNames() As String
    Friend Buttons() As SolidEdgeFramework_VALRETIA.CommandBarButton
    ' SE command loading calls
    Friend CommandIds() As Integer
    Friend SECommandIds() As Integer
    Friend CommandIcons() As String
    Friend CommandStyles() As Integer
    Friend CommandHelpFile() As String
    Friend CommandHelpIndex() As Integer
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property
    Public Property ID() As String
        Get
            Return _ID
        End Get
        Set(ByVal Value As String)
            _ID = Value
        End Set
    End Property
    Public ReadOnly Property CommandCount() As Integer
        Get
            Dim total As Integer = 0
            ' Groups must be set before this is read, because the loop dereferences it.
            For groupOn As Integer = 0 To Me.Groups.Values.Count - 1
                total = total + Groups.Values(groupOn).CmdList.Count
            Next
            Return total
        End Get
    End Property
    ''' <summary>
    ''' This is Overloads, not Overrides, so it runs only through an EnvironmentInfo reference;
    ''' through Object the default ToString runs.
    ''' </summary>
    Public Overloads Function ToString() As String
        Return Me.Name + "(" + Me.ID + ")"
    End Function
    ''' <summary>
    ''' A group name that already exists returns its existing key. Otherwise the code probes upward
    ''' from toolGroupKey until it reaches a free key.
    ''' </summary>
    Public Function AddGroupByKey(ByVal toolGroupKey As Integer, ByVal groupName As String) As Integer
        ' A linear search by name. A matching group returns its key even when toolGroupKey
        ' differs.
        For grCount As Integer = 0 To Me.Groups.Count - 1
            If Me.Groups.Values(grCount).GroupName = groupName Then
                Return Me.Groups.Keys(grCount)
            End If
        Next
        ' The search probes upward, so a request for 10 with 10 and 11 taken assigns 12.
        Dim grIndex As Integer = toolGroupKey
        While Me.Groups.ContainsKey(grIndex)
            grIndex = grIndex + 1
        End While
        ' ToolConfiguredKey keeps the requested key while Key holds the assigned one, so the two
        ' differ whenever probing moved it.
        Dim grInfo As New GroupInfo(groupName, toolGroupKey)
        grInfo.Key = grIndex
        Me.Groups.Add(grIndex, grInfo)
        Return grIndex
    End Function
End Class

Friend Class GroupInfo
    Private _GroupName As String
    Private _CmdList As SortedList(Of Integer, CommandInfo)
    Private _ToolConfiguredKey As Integer
    Private _Key As Integer
    Friend ReadOnly Property GroupName() As String
        Get
            Return _GroupName
        End Get
    End Property
    Friend ReadOnly Property CmdList() As SortedList(Of Integer, CommandInfo)
        Get
            Return _CmdList
        End Get
    End Property
    Friend ReadOnly Property ToolConfiguredKey() As Integer
        Get
            Return _ToolConfiguredKey
        End Get
    End Property
    Friend Property Key() As Integer
        Get
            Return _Key
        End Get
        Set(ByVal Value As Integer)
            _Key = Value
        End Set
    End Property
    ''' <summary>
    ''' Both constructors pass through here, so CmdList is never Nothing.
    ''' </summary>
    Private Sub New()
        MyBase.New()
        _CmdList = New SortedList(Of Integer, CommandInfo)
    End Sub
    Public Sub New(ByVal name As String, desiredKey As Integer)
        Me.New()
        _GroupName = name
        _ToolConfiguredKey = desiredKey
    End Sub
    Public Overrides Function ToString() As String
        Return String.Format("Group: {0} ({1}->{2})", GroupName, ToolConfiguredKey, Key)
    End Function
    ''' <summary>
    ''' A command with the same CombinedID returns its existing key. Otherwise the code probes
    ''' upward from toolCommandKey until it reaches a free key.
    ''' </summary>
    Friend Function AddCommandByKey(ByVal toolCommandKey As Integer, ByVal toolIndex As Integer, ByVal commandIndex As Short) As Integer
        ' The CommandInfo is built first only to compute its CombinedID for the duplicate check,
        ' and it is stored only when no match is found.
        Dim cmdTemp As New CommandInfo(toolIndex, commandIndex, toolCommandKey)
        For cmdCount As Integer = 0 To CmdList.Count - 1
            ' Matching is by CombinedID, not by key, so re-adding tool 3, command 7 under another
            ' requested key returns its existing key.
            If CmdList.Values(cmdCount).CombinedID = cmdTemp.CombinedID Then
                Return CmdList.Keys(cmdCount)
            End If
        Next
        ' With keys 5 and 6 used, a request for 5 gets 7; keys are unique only within this group.
        Dim cmdOn As Integer = toolCommandKey
        While CmdList.ContainsKey(cmdOn)
            cmdOn = cmdOn + 1
        End While
        cmdTemp.Key = cmdOn
        CmdList.Add(cmdOn, cmdTemp)
        Return cmdOn
    End Function
End Class

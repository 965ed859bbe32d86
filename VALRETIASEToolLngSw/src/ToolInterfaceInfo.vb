''' <summary>
''' Contains info on command bar descriptions
''' </summary>
''' <remarks></remarks>
Friend Class ToolInterfaceInfo

    ''' <summary>
    ''' Button text
    ''' </summary>
    ''' <value></value>
    Public Property CommandText() As String
        Get
            CommandText = _CommandText
        End Get
        Set(ByVal Value As String)
            _CommandText = Value
        End Set
    End Property

    ''' <summary>
    ''' The string fields start as Nothing, so unset text properties return Nothing, not "".
    ''' </summary>
    Private _CommandText As String

    ''' <summary>
    ''' Button tooltip
    ''' </summary>
    ''' <value></value>
    Public Property CommandToolTip() As String
        Get
            CommandToolTip = _CommandToolTip
        End Get
        Set(ByVal Value As String)
            _CommandToolTip = Value
        End Set
    End Property

    Private _CommandToolTip As String

    ''' <summary>
    ''' Button status text
    ''' </summary>
    ''' <value></value>
    Public Property CommandStatusText() As String
        Get
            CommandStatusText = _CommandStatusText
        End Get
        Set(ByVal Value As String)
            _CommandStatusText = Value
        End Set
    End Property

    Private _CommandStatusText As String

    ''' <summary>
    ''' Group of the button
    ''' </summary>
    ''' <value></value>
    Public Property CommandGroup() As String
        Get
            CommandGroup = _CommandGroup
        End Get
        Set(ByVal Value As String)
            _CommandGroup = Value
        End Set
    End Property

    Private _CommandGroup As String

    ''' <summary>
    ''' Icon to be used (full file path)
    ''' </summary>
    ''' <value></value>
    Public Property CommandIcon() As String
        Get
            CommandIcon = _CommandIcon
        End Get
        Set(ByVal Value As String)
            _CommandIcon = Value
        End Set
    End Property

    Private _CommandIcon As String

    ''' <summary>
    ''' Stored as a raw integer with no range check here.
    ''' </summary>
    Public Property CommandStyle() As Integer
        Get
            CommandStyle = _CommandStyle
        End Get
        Set(ByVal Value As Integer)
            _CommandStyle = Value
        End Set
    End Property

    Private _CommandStyle As Integer


    Public Overrides Function ToString() As String
        ' Lists and property grids show the object by its button text. This is Nothing until
        ' CommandText is set.
        ToString = CommandText
    End Function

End Class

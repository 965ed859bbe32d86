''' <summary>
''' Holds per-user settings for the tool's form, each as a property with a backing field: floating
''' state, position, last-used function and group indexes, buttons per row, collapsed groups,
''' favorites, dim counts and whether the sum is shown. The ComponentModel attributes set the
''' category, description and label that a property grid shows for each property. The constructor
''' gives every property its starting value.
''' </summary>
Friend Class ToolPrivatePreferences
    ''' <summary>
    ''' These defaults stay until something overwrites them. The lists start empty rather than
    ''' Nothing, so readers can call Add or Count without a null check.
    ''' </summary>
    Public Sub New()
        FormFloating = True
        FormTop = 0
        FormLeft = 0
        ' LastFunction is the only last-used index that starts at -1; the others start at 0.
        LastFunction = -1
        LastTolFunction = 0
        LastClassFunction = 0
        LastHoleShaftFunction = 0
        LastCalloutFunction = 0
        LastGroup = 0
        ButtonInRow = 4
        GroupCollapsed = New List(Of Boolean)
        Favorites = New List(Of Integer)
        DimCountNumber = 6
        ShowSum = True
        DimCount360Number = 8
    End Sub

    ''' <summary>
    ''' Category places every property under Form1 in a property grid, Description supplies its help
    ''' text, and DisplayName supplies its label.
    ''' </summary>
    <ComponentModel.Category("Form1"),
    ComponentModel.Description("Form floating or bound"),
ComponentModel.DisplayName("FormFloating")>
    Public Property FormFloating() As Boolean
        Get
            Return _FormFloating
        End Get
        Set(ByVal Value As Boolean)
            _FormFloating = Value
        End Set
    End Property
    <ComponentModel.Category("Form1"),
    ComponentModel.Description("Form top position"),
    ComponentModel.DisplayName("FormTop")>
    Public Property FormTop() As Integer
        Get
            Return _FormTop
        End Get
        Set(ByVal Value As Integer)
            _FormTop = Value
        End Set
    End Property
    <ComponentModel.Category("Form1"),
    ComponentModel.Description("Form left position"),
    ComponentModel.DisplayName("FormLeft")>
    Public Property FormLeft() As Integer
        Get
            Return _FormLeft
        End Get
        Set(ByVal Value As Integer)
            _FormLeft = Value
        End Set
    End Property
    <ComponentModel.Category("Form1"),
    ComponentModel.Description("Last used function"),
    ComponentModel.DisplayName("LastFunction")>
    Public Property LastFunction() As Integer
        Get
            Return _LastFunction
        End Get
        Set(ByVal Value As Integer)
            _LastFunction = Value
        End Set
    End Property
    <ComponentModel.Category("Form1"),
    ComponentModel.Description("Last used tolerance function"),
    ComponentModel.DisplayName("LastTolFunction")>
    Public Property LastTolFunction() As Integer
        Get
            Return _LastTolFunction
        End Get
        Set(ByVal Value As Integer)
            _LastTolFunction = Value
        End Set
    End Property
    ''' <summary>
    ''' This property and the next two have no DisplayName, so a property grid labels them with
    ''' their property names.
    ''' </summary>
    <ComponentModel.Category("Form1"),
    ComponentModel.Description("Last used class function")>
    Public Property LastClassFunction() As Integer
        Get
            Return _LastClassFunction
        End Get
        Set(ByVal Value As Integer)
            _LastClassFunction = Value
        End Set
    End Property
    <ComponentModel.Category("Form1"),
    ComponentModel.Description("Last used hole/shaft function")>
    Public Property LastHoleShaftFunction() As Integer
        Get
            Return _LastHoleShaftFunction
        End Get
        Set(ByVal Value As Integer)
            _LastHoleShaftFunction = Value
        End Set
    End Property
    <ComponentModel.Category("Form1"),
    ComponentModel.Description("Last used callout function")>
    Public Property LastCalloutFunction() As Integer
        Get
            Return _LastCalloutFunction
        End Get
        Set(ByVal Value As Integer)
            _LastCalloutFunction = Value
        End Set
    End Property
    <ComponentModel.Category("Form1"),
    ComponentModel.Description("Last used Group"),
    ComponentModel.DisplayName("LastGroup")>
    Public Property LastGroup() As Integer
        Get
            Return _LastGroup
        End Get
        Set(ByVal value As Integer)
            _LastGroup = value
        End Set
    End Property
    ''' <summary>
    ''' The label shown is ButtonsInRow while the property is named ButtonInRow, so a text search
    ''' for one name will not find the other.
    ''' </summary>
    <ComponentModel.Category("Form1"),
    ComponentModel.Description("Button count in row"),
    ComponentModel.DisplayName("ButtonsInRow")>
    Public Property ButtonInRow() As Integer
        Get
            Return _ButtonInRow
        End Get
        Set(ByVal value As Integer)
            _ButtonInRow = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored list itself, so changes made through it change these
    ''' preferences. Nothing here ties its length to any group count.
    ''' </summary>
    <ComponentModel.Category("Form1"),
    ComponentModel.Description("list of collapsed state"),
    ComponentModel.DisplayName("GroupCollapsed")>
    Public Property GroupCollapsed() As List(Of Boolean)
        Get
            Return _GroupCollapsed
        End Get
        Set(ByVal value As List(Of Boolean))
            _GroupCollapsed = value
        End Set
    End Property

    ''' <summary>
    ''' Like GroupCollapsed, this list is returned by reference and can be replaced as a whole
    ''' through the setter, including with Nothing.
    ''' </summary>
    <ComponentModel.Category("Form1"),
    ComponentModel.Description("Favorites content"),
    ComponentModel.DisplayName("Favorites")>
    Public Property Favorites() As List(Of Integer)
        Get
            Return _Favorites
        End Get
        Set(ByVal value As List(Of Integer))
            _Favorites = value
        End Set
    End Property

    <ComponentModel.Category("Form1"),
    ComponentModel.Description("Last used dim Count"),
    ComponentModel.DisplayName("DimCount")>
    Public Property DimCountNumber() As Integer
        Get
            Return _DimCountNumber
        End Get
        Set(ByVal value As Integer)
            _DimCountNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Only the flag is stored here; no sum is computed in this class.
    ''' </summary>
    <ComponentModel.Category("Form1"),
    ComponentModel.Description("Show the sum (DIN 406)"),
    ComponentModel.DisplayName("ShowSum")>
    Public Property ShowSum() As Boolean
        Get
            Return _ShowSum
        End Get
        Set(ByVal value As Boolean)
            _ShowSum = value
        End Set
    End Property

    <ComponentModel.Category("Form1"),
    ComponentModel.Description("Last used dim 360 deg count"),
    ComponentModel.DisplayName("DimCount360")>
    Public Property DimCount360Number() As Integer
        Get
            Return _DimCount360Number
        End Get
        Set(ByVal value As Integer)
            _DimCount360Number = value
        End Set
    End Property

    ''' <summary>
    ''' Backing fields for the properties above; the constructor assigns every one of them.
    ''' </summary>
    Dim _FormFloating, _ShowSum As Boolean
    Dim _FormTop, _FormLeft, _LastFunction, _LastTolFunction, _LastClassFunction, _LastHoleShaftFunction,
        _LastCalloutFunction, _LastGroup, _ButtonInRow, _DimCountNumber, _DimCount360Number As Integer
    Dim _GroupCollapsed As List(Of Boolean)
    Dim _Favorites As List(Of Integer)
End Class

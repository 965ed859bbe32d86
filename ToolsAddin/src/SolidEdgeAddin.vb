Imports VALRETIA.Framework
Imports SE = VALRETIA.SolidEdge
Imports ToolsAddin.CrossProcess
Imports log4net

''' <summary>
''' Base for the host add-in entry point: the host calls the interface methods, and each one
''' forwards to an overridable AddinOn* method that derived classes fill in.
''' </summary>
Public MustInherit Class SolidEdgeAddin
    Implements SolidEdgeFramework_VALRETIA.ISolidEdgeAddIn

    ' Abstract base class for Solid Edge Addins.
    ' Derived classes can modify this class and replace all
    ' signatures with the corresponding ComLib signature.

    ' Note! If you insert methods into this template take care
    ' that you do not overload the generated interface methods with
    ' the method name, otherwise compilation will fail with:
    ' overloads cannot differ only by Parameter/return type.
    ' Use either another method name or another parameter type.

    ' Global variable referencing this instance's derived class.
    Private Shared _instance As SolidEdgeAddin

    ' Global variable referencing the Solid Edge Application object.
    Private _application As SolidEdgeFramework_VALRETIA.Application

    ' Global variable referencing the Solid Edge AddIn (as Object) object.
    Private _addInInstance As SolidEdgeFramework_VALRETIA.AddIn

    ''' <summary>
    ''' Protected on a MustInherit class, so only a derived add-in can create an instance.
    ''' </summary>
    Protected Sub New()

    End Sub

    ' Implementation -------------------------------------------------------

    ' Default implementation for ISolidEdgeAddIn OnConnection.
    Public Sub OnConnection(ByVal Application As Object, ByVal ConnectMode As SolidEdgeFramework_VALRETIA.SeConnectMode, ByVal AddInInstance As SolidEdgeFramework_VALRETIA.AddIn) Implements SolidEdgeFramework_VALRETIA.ISolidEdgeAddIn.OnConnection
        ' Shared field, so it always holds the most recently connected instance.
        _instance = Me
        ' TryCast leaves _application as Nothing if the host passes some other object, and
        ' overrides then get Nothing as well.
        _application = TryCast(Application, SolidEdgeFramework_VALRETIA.Application)
        ' All fields are set before the virtual call, so overrides can already read Application,
        ' AddIn and the other properties below.
        _addInInstance = AddInInstance

        ' Invoke virtual method.
        AddinOnConnection(_application, ConnectMode, AddInInstance)

    End Sub

    ' Default implementation for ISolidEdgeAddIn OnConnectoToEnvironment.
    Public Sub OnConnectToEnvironment(ByVal EnvCatID As String, ByVal pEnvironmentDispatch As Object, ByVal bFirstTime As Boolean) Implements SolidEdgeFramework_VALRETIA.ISolidEdgeAddIn.OnConnectToEnvironment
        Dim Environment As SolidEdgeFramework_VALRETIA.Environment = TryCast(pEnvironmentDispatch, SolidEdgeFramework_VALRETIA.Environment)
        ' New Guid throws FormatException for a string not in GUID format, and then the override
        ' below is never invoked for that environment.
        Dim EnvID As Guid = New Guid(EnvCatID)

        ' Invoke virtual method.
        AddinOnConnectToEnvironment(Environment, bFirstTime)

    End Sub

    ' Default implementation for ISolidEdgeAddIn OnDisconnection.
    Public Sub OnDisconnection(ByVal DisconnectMode As SolidEdgeFramework_VALRETIA.SeDisconnectMode) Implements SolidEdgeFramework_VALRETIA.ISolidEdgeAddIn.OnDisconnection

        ' Invoke virtual method.
        AddinOnDisconnection(DisconnectMode)

    End Sub

    ' Virtual protected methods to be overridden by derived classes --

    ' Virtual method of the derived class is invoked via OnConnection.
    Public Overridable Sub AddinOnConnection(ByVal application As SolidEdgeFramework_VALRETIA.Application, ByVal ConnectMode As SolidEdgeFramework_VALRETIA.SeConnectMode, ByVal AddInInstance As SolidEdgeFramework_VALRETIA.AddIn)

    End Sub

    ' Virtual method of the derived class is invoked via OnConnectToEnvironment.
    Public Overridable Sub AddinOnConnectToEnvironment(ByVal environment As SolidEdgeFramework_VALRETIA.Environment, ByVal firstTime As Boolean)

    End Sub

    ' Virtual method of the derived class is invoked via OnDisconnection.
    Public Overridable Sub AddinOnDisconnection(ByVal DisconnectMode As SolidEdgeFramework_VALRETIA.SeDisconnectMode)

    End Sub

    ' Properties ----------------------------------------------------------------------

    ' Path to native resource DLL containing Solid Edge commands, ribbons, and menus.
    ' Overridable property for derived classes.
    Public Overridable ReadOnly Property NativeResourcesDllPath() As String
        Get
            ' By default this points to this add-in's own assembly file, so commands, ribbons and
            ' menus are looked up there unless a derived class overrides it.
            Return Me.GetType().Assembly.Location
        End Get
    End Property

    ' Get a reference to the Solid Edge Application object.
    Public ReadOnly Property Application() As SolidEdgeFramework_VALRETIA.Application
        Get
            Return _application
        End Get
    End Property
    ' Get a reference to the AddIn instance.
    Public ReadOnly Property AddIn() As SolidEdgeFramework_VALRETIA.ISEAddIn
        Get
            ' This and the properties below return Nothing when the add-in object does not
            ' implement the requested interface, so callers must check before use.
            Return TryCast(_addInInstance, SolidEdgeFramework_VALRETIA.ISEAddIn)
        End Get
    End Property
    ' Get a reference to the AddInEx instance.
    Public ReadOnly Property AddInEx() As SolidEdgeFramework_VALRETIA.ISEAddInEx
        Get
            Return TryCast(_addInInstance, SolidEdgeFramework_VALRETIA.ISEAddInEx)
        End Get
    End Property
    ' Get a reference to the AddInEx2 instance.
    Public ReadOnly Property AddInEx2() As SolidEdgeFramework_VALRETIA.ISEAddInEx2
        Get
            Return TryCast(_addInInstance, SolidEdgeFramework_VALRETIA.ISEAddInEx2)
        End Get
    End Property

    ' Get a reference to the SolidEdgeBar instance.
    Public ReadOnly Property EdgeBar() As SolidEdgeFramework_VALRETIA.ISolidEdgeBar
        Get
            Return TryCast(_addInInstance, SolidEdgeFramework_VALRETIA.ISolidEdgeBar)
        End Get
    End Property

    ' Get a reference to the SolidEdgeBarEx instance.
    Public ReadOnly Property EdgeBarEx() As SolidEdgeFramework_VALRETIA.ISolidEdgeBarEx
        Get
            Return TryCast(_addInInstance, SolidEdgeFramework_VALRETIA.ISolidEdgeBarEx)
        End Get
    End Property

    ' Get a reference to the SolidEdgeBarEx2 instance.
    Public ReadOnly Property EdgeBarEx2() As SolidEdgeFramework_VALRETIA.ISolidEdgeBarEx2
        Get
            Return TryCast(_addInInstance, SolidEdgeFramework_VALRETIA.ISolidEdgeBarEx2)
        End Get
    End Property

End Class

' Holds the tool-wide settings and starts each one with a working default in the constructor. Each
' public read/write property carries attributes for display and editing in a property grid, and
' the class is marked for XML serialization, so the same instance serves as both the editable
' settings and the saved file. Start positions are kept as a list of per-paper-size entries of the
' nested point class. When settings come from the older preferences type, the upgrade copies them
' into an instance that was already built by the constructor, because it finds the existing
' start-position entries and changes them rather than adding new ones. The upgrade then stamps the
' file version.
Imports VALRETIA.Framework.Base.Commands
Imports VALRETIA.Framework.UI.CG
Imports System.Xml.Serialization
Imports System.ComponentModel

''' <summary>
''' Class containing the global preferences for the tool
''' </summary>
<Category("VALRETIAToolGlobalPreferences")>
<XmlRoot("SymbColectionProperties1")>
<DisplayName("Preferences")>
<DefaultProperty("DataSourceForGeneralData")>
Public Class ToolGlobalPreferences
    ''' <summary>
    ''' Every default is set here, so a new instance is complete before any property is read or any
    ''' upgrade runs. A serializer that calls this constructor begins from these values and
    ''' overwrites only what it reads.
    ''' </summary>
    Public Sub New()
        ' Matches the DefaultValue on DataSourceForGeneralData, so leaving that value out of a
        ' file gives the same result as writing it.
        DataSourceForGeneralData = EGeneralDataSource.Interactive
        DataSourceStopAtModelError = True
        AllowAssemblyDrawings = True
        PropertyNameForDefaultSymbol = "Surfaces"
        PropertyNameForPlaceholders = "GeneralSymbol"
        ' Entries can hold two languages split by a slash, as in the first entry, per the
        ' property's description.
        ListProductionMethod = New List(Of String) From {
            "geschliffen/ground",
            "hohnen",
            "poliert"
        }
        ListSurfaceRoughness = New List(Of String) From {
            "Ra 0,8",
            "Ra 1,6",
            "Ra 3,2",
            "Ra 6,3",
            "Ra 12,5"
        }
        ListPlaceholderDefinitions = New List(Of String) From {
            "Rz10",
            "(x)Ra6.3"
        }
        ' The exclude lists accept regular expressions. The last entry is anchored at both ends,
        ' so it matches only text that is wholly that phrase, with one or more whitespace
        ' characters between the two words and either spelling of the middle vowel. The first two
        ' entries contain no special characters.
        ListSurfaceRoughnessExcludes = New List(Of String) From {
            "Bearbeitungszugabe",
            "WN238",
            "^manufact[uo]ring\s+allowance$"
        }
        ListProductionMethodExcludes = New List(Of String) From {
            "Lackiert"
        }
        GroupName = "Oberflaechensymbole"
        DoCommas = False
        ' Lengths are in metres, as the format descriptions say. Gap1 is 1 mm and Gap2 is 0.5 mm.
        Gap1 = 0.001
        Gap2 = 0.0005
        Font = "Arial"
        ' A text height of 0.0025 m is 2.5 mm.
        TextSize = 0.0025
        ' Only six sizes get an entry here: A0 to A4 landscape and A4 portrait. Every other
        ' EPaperSize value has no start point unless one is added. All entries share StartY 0.1 m,
        ' and StartX falls from 0.979 m for A0 to 0 for A4 portrait.
        StartPos = New List(Of PaperSizeStartPoint) From {
            New PaperSizeStartPoint() With {.SizeName = EPaperSize.IsoA0Wide, .StartX = 0.979, .StartY = 0.1},
            New PaperSizeStartPoint() With {.SizeName = EPaperSize.IsoA1Wide, .StartX = 0.631, .StartY = 0.1},
            New PaperSizeStartPoint() With {.SizeName = EPaperSize.IsoA2Wide, .StartX = 0.384, .StartY = 0.1},
            New PaperSizeStartPoint() With {.SizeName = EPaperSize.IsoA3Wide, .StartX = 0.21, .StartY = 0.1},
            New PaperSizeStartPoint() With {.SizeName = EPaperSize.IsoA4Wide, .StartX = 0.087, .StartY = 0.1},
            New PaperSizeStartPoint() With {.SizeName = EPaperSize.IsoA4Tall, .StartX = 0.00, .StartY = 0.1}
        }

    End Sub

#Region "Form"

    ''' <summary>
    ''' Interactive is the first member and so has the value 0, which is also the value the backing
    ''' field holds before the constructor assigns it.
    ''' </summary>
    Public Enum EGeneralDataSource
        Interactive
        Model
    End Enum

    'Values match the paper size constants of the CAD system
    Public Enum EPaperSize

        ''' <summary>
        ''' The numbers follow the pattern of the CAD constants. Each landscape size is odd and each
        ''' portrait size is the even number below it, for example A4Tall 28 and A4Wide 29, and the
        ''' pattern continues through Quatro at 46 and 47. PaperSizeStartPoint.ToString looks names
        ''' up by these numbers, so every value must stay equal to its CAD counterpart.
        ''' </summary>
        IsoA5Wide = 27

        IsoA4Wide = 29
        IsoA3Wide = 31
        IsoA2Wide = 33
        IsoA1Wide = 35
        IsoA0Wide = 37

        IsoA5Tall = 26

        IsoA4Tall = 28
        IsoA3Tall = 30
        IsoA2Tall = 32

        IsoA1Tall = 34
        IsoA0Tall = 36


        IsoB4Wide = 41

        IsoB5Wide = 39

        IsoC5Wide = 43

        IsoDLWide = 45
        IsoQuatroWide = 47


        IsoB4Tall = 40

        IsoB5Tall = 38

        IsoC5Tall = 42

        IsoDLTall = 44
        IsoQuatroTall = 46

    End Enum


#End Region


#Region "Properties"

    ''' <summary>
    ''' The version number of the current class
    ''' </summary>
    <Category("Class")>
    <Description("Version of these preferences = 1, do NOT change")>
    <DisplayName("FilePrefsVersion")>
    <DefaultValue(0)>
    Public Property FilePrefsVersion As Integer
        Get
            ' Because DefaultValue is 0, an XML serializer leaves this value out of the file while
            ' it is 0. Such a file reads back as 0, the same as an instance that was never
            ' upgraded.
            Return _FilePrefsVersion
        End Get
        Set(ByVal value As Integer)
            _FilePrefsVersion = value
        End Set
    End Property
    ''' <summary>
    ''' A new instance starts at 0, the same as the DefaultValue. Within this class only
    ''' UpgradeFromPreviousVersion sets it to 1.
    ''' </summary>
    Private _FilePrefsVersion As Integer = 0

    ''' <summary>
    ''' The version number of the preferences used by the tool
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property ToolPrefsVersion As Integer
        Get
            ' This property is read-only and hidden from the grid, so it never appears in the
            ' editor and is not written as an element by XML serialization. It always reports the
            ' fixed value of its field.
            Return _ToolPrefsVersion
        End Get
    End Property
    ''' <summary>
    ''' Equals the value that UpgradeFromPreviousVersion writes into FilePrefsVersion.
    ''' </summary>
    Private _ToolPrefsVersion As Integer = 1

#End Region

#Region "PreferencesSave"

    ''' <summary>Get the general text of the symbol from the file or from the model</summary>
    <Category("Main")>
    <Description("Source for default and placeholder symbols")>
    <DisplayName("DataSourceForGeneralData")>
    <DefaultValue(EGeneralDataSource.Interactive)>
    Public Property DataSourceForGeneralData As EGeneralDataSource
        Get
            ' Chooses whether the default and placeholder symbols are entered by hand or read from
            ' the model. The two property names below apply to the model source.
            Return _DataSourceForGeneralData

        End Get
        Set(value As EGeneralDataSource)
            _DataSourceForGeneralData = value
        End Set
    End Property
    Private _DataSourceForGeneralData As EGeneralDataSource

    ''' <summary>Stop if the model holds no symbol information</summary>
    <Category("Main")>
    <Description("Stop if no information can be found in 3D Model")>
    <DisplayName("DataSourceStopAtModelError")>
    Public Property DataSourceStopAtModelError As Boolean
        Get
            ' True by default, set in the constructor. This property has no DefaultValue, so a
            ' serializer writes it in every case.
            Return _DataSourceStopAtModelError
        End Get
        Set(value As Boolean)
            _DataSourceStopAtModelError = value
        End Set
    End Property
    Private _DataSourceStopAtModelError As Boolean

    ''' <summary>Allow drawings of assemblies</summary>
    <Category("Main")>
    <Description("Allow drawings of assemblies")>
    <DisplayName("AllowAssemblyDrawings")>
    Public Property AllowAssemblyDrawings As Boolean
        Get
            Return _AllowAssemblyDrawings
        End Get
        Set(value As Boolean)
            _AllowAssemblyDrawings = value
        End Set
    End Property
    Private _AllowAssemblyDrawings As Boolean

    ''' <summary>Property name in 3D for the default symbol</summary>
    <Category("Main")>
    <Description("Name of 3D file property that defines the default symbol (source=model")>
    <DisplayName("PropertyNameForDefaultSymbol")>
    Public Property PropertyNameForDefaultSymbol As String
        Get
            ' Names the 3D file property read for the default symbol. The constructor default is
            ' "Surfaces".
            Return _PropertyNameForDefaultSymbol
        End Get
        Set(ByVal value As String)
            _PropertyNameForDefaultSymbol = value
        End Set
    End Property
    Private _PropertyNameForDefaultSymbol As String

    ''' <summary>Property name in 3D for the placeholder symbols</summary>
    <Category("Main")>
    <Description("Name of 3D file property that defines the placeholder symbol (source=model)")>
    <DisplayName("PropertyNameForPlaceholders")>
    Public Property PropertyNameForPlaceholders As String
        Get
            ' Names the 3D file property read for the placeholder symbols. The constructor default
            ' is "GeneralSymbol".
            Return _PropertyNameForPlaceholders
        End Get
        Set(ByVal value As String)
            _PropertyNameForPlaceholders = value
        End Set
    End Property
    Private _PropertyNameForPlaceholders As String

    ''' <summary>Value for production method</summary> 
    <Category("ValueLists")>
    <Description("List of Production method values, can be dual language (lang1/lang2)")>
    <DisplayName("ListProductionMethod")>
    <Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))>
    Public Property ListProductionMethod As List(Of String)
        Get
            ' The getter returns the stored list object itself. Changes made through the grid's
            ' string-collection editor, or by any caller, alter this instance's list directly
            ' rather than a copy.
            Return _ListProductionMethod
        End Get
        Set(ByVal value As List(Of String))
            _ListProductionMethod = value
        End Set
    End Property
    Private _ListProductionMethod As List(Of String)

    ''' <summary>Allowed values for surface roughness</summary> 
    <Category("ValueLists")>
    <Description("List of Surface roughness values (Ra, Rz, Nx ...)")>
    <DisplayName("ListSurfaceRoughness")>
    <Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))>
    Public Property ListSurfaceRoughness As List(Of String)
        Get
            Return _ListSurfaceRoughness
        End Get
        Set(ByVal value As List(Of String))
            _ListSurfaceRoughness = value
        End Set
    End Property
    Private _ListSurfaceRoughness As List(Of String)

    ''' <summary>Allowed values for place holder symbols</summary> 
    <Category("ValueLists")>
    <Description("List of Values for placeholder symbols, use for placeholders x,y,z... (list)")>
    <DisplayName("ListPlaceholderDefinitions")>
    <Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))>
    Public Property ListPlaceholderDefinitions As List(Of String)
        Get
            ' The defaults are "Rz10" and "(x)Ra6.3". The second shows a placeholder letter in
            ' parentheses before a roughness value, following the description's placeholders x, y,
            ' z.
            Return _ListPlaceholderDefinitions
        End Get
        Set(ByVal value As List(Of String))
            _ListPlaceholderDefinitions = value
        End Set
    End Property
    Private _ListPlaceholderDefinitions As List(Of String)

    ''' <summary>Excluded roughness values</summary> 
    <Category("Filter")>
    <Description("Exclude list of symbols with this roughness, Regular Expressions can be used")>
    <DisplayName("ListSurfaceRoughnessExcludes")>
    <Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))>
    Public Property ListSurfaceRoughnessExcludes As List(Of String)
        Get
            ' Each entry is a pattern for roughness values to leave out. Regular expressions are
            ' allowed, per the description.
            Return _ListSurfaceRoughnessExcludes
        End Get
        Set(ByVal value As List(Of String))
            _ListSurfaceRoughnessExcludes = value
        End Set
    End Property
    Private _ListSurfaceRoughnessExcludes As List(Of String)

    ''' <summary>Excluded production methods</summary> 
    <Category("Filter")>
    <Description("Exclude symbols with this production method, Regular Expressions can be used")>
    <DisplayName("ListProductionMethodExcludes")>
    <Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))>
    Public Property ListProductionMethodExcludes As List(Of String)
        Get
            ' Each entry is a pattern for production methods to leave out. The default is the
            ' single entry "Lackiert".
            Return _ListProductionMethodExcludes
        End Get
        Set(ByVal value As List(Of String))
            _ListProductionMethodExcludes = value
        End Set
    End Property
    Private _ListProductionMethodExcludes As List(Of String)

    ''' <summary>Default group name</summary>
    <Category("Format")>
    <Description("Name of group for symbol collection")>
    <DisplayName("GroupName")>
    Public Property GroupName As String
        Get
            ' The constructor default is "Oberflaechensymbole".
            Return _GroupName
        End Get
        Set(ByVal value As String)
            _GroupName = value
        End Set
    End Property
    Private _GroupName As String

    ''' <summary>Show commas between symbols</summary>
    <Category("Format")>
    <Description("Show commas")>
    <DisplayName("Do Commas")>
    Public Property DoCommas As Boolean
        Get
            ' False by default, so symbols are shown without commas unless this is turned on.
            Return _DoCommas
        End Get
        Set(ByVal value As Boolean)
            _DoCommas = value
        End Set
    End Property
    Private _DoCommas As Boolean

    ''' <summary>Gap betwen symbols</summary>
    <Category("Format")>
    <Description("Gap between 1st symbol and parenthesis (m)")>
    <DisplayName("Gap 1")>
    Public Property Gap1 As Double
        Get
            ' Measured in metres. The default of 0.001 is the space between the first symbol and
            ' the opening parenthesis.
            Return _Gap1
        End Get
        Set(ByVal value As Double)
            _Gap1 = value
        End Set
    End Property
    Private _Gap1 As Double


    ''' <summary>
    ''' Measured in metres. The default of 0.0005 is half of Gap1 and is used for spacing inside the
    ''' parentheses.
    ''' </summary>
    <Category("Format")>
    <Description("Gap between elements inside parentheses (m)")>
    <DisplayName("Gap 2")>
    Public Property Gap2 As Double
        Get
            Return _Gap2
        End Get
        Set(ByVal value As Double)
            _Gap2 = value
        End Set
    End Property
    Private _Gap2 As Double

    ''' <summary>Text font to use (string)</summary>
    <Category("Format")>
    <Description("Font to use in symbols")>
    <DisplayName("Font")>
    Public Property Font As String
        Get
            ' Holds a font name as plain text. The constructor sets "Arial".
            Return _Font
        End Get
        Set(ByVal value As String)
            _Font = value
        End Set
    End Property
    Private _Font As String


    ''' <summary>Text height to use</summary>
    <Category("Format")>
    <Description("Text height in symbols (m)")>
    <DisplayName("TextSize")>
    Public Property TextSize As Double
        Get
            Return _TextSize
        End Get
        Set(ByVal value As Double)
            _TextSize = value
        End Set
    End Property
    Private _TextSize As Double

    ''' <summary>Start positions per paper size</summary>
    <Category("Position")>
    <DisplayName("Positions")>
    <Description("List of start position per paper size of the sheet (Unit is m)")>
    Public Property StartPos As List(Of PaperSizeStartPoint)
        Get
            ' Returns the live list, so the upgrade and callers change its entries in place.
            ' Entries added here for other sizes work the same way.
            Return _StartPos
        End Get
        Set(ByVal value As List(Of PaperSizeStartPoint))
            _StartPos = value
        End Set
    End Property
    Private _StartPos As List(Of PaperSizeStartPoint)

#End Region

#Region "PaperSizeStartPoint"

    ''' <summary>
    ''' Stores the size as the tool's own enum instead of the CAD constant type, so it can be
    ''' serialized. The numeric match keeps the two types in step.
    ''' </summary>
    Public Class PaperSizeStartPoint

        'Name of paper size, workaround to be able to serialize SolidEdgeConstants_VALRETIA.PaperSizeConstants
        Public Property SizeName As EPaperSize
        Public Property StartX As Double
        Public Property StartY As Double

        Public Overrides Function ToString() As String
            ' Names the size by the CAD constant with the same number. For IsoA4Wide with defaults
            ' this shows the name of constant 29, followed by x=0.087 and y=0.1.
            Return $"{System.Enum.GetName(GetType(SolidEdgeConstants_VALRETIA.PaperSizeConstants), SizeName)}: x={StartX}, y={StartY}"
        End Function

    End Class

#End Region


#Region "Upgrade"
    ''' <summary>
    ''' Must be called on an instance whose StartPos still holds entries, as the constructor leaves
    ''' it. If an entry has been removed, its old position is skipped.
    ''' </summary>
    Friend Sub UpgradeFromPreviousVersion(oldCon As ToolGlobalPreferences0)
        Dim startPoint As PaperSizeStartPoint
        With oldCon
            DataSourceForGeneralData = .DataSourceForGeneralData
            DataSourceStopAtModelError = .DataSourceStopAtModelError
            AllowAssemblyDrawings = .AllowAssemblyDrawings

            ListProductionMethod = .ListProductionMethod
            ListSurfaceRoughness = .ListSurfaceRoughness
            ListSurfaceRoughnessExcludes = .ListSurfaceRoughnessExcludes
            ListProductionMethodExcludes = .ListProductionMethodExcludes
            ListPlaceholderDefinitions = .ListPlaceholderDefinitions

            PropertyNameForDefaultSymbol = .PropertyNameForDefaultSymbol
            PropertyNameForPlaceholders = .PropertyNameForPlaceholders

            GroupName = .GroupName
            DoCommas = .DoCommas
            Gap1 = .Gap1
            Gap2 = .Gap2
            Font = .Font
            TextSize = .TextSize

            ' The old type keeps separate landscape and portrait positions only for A4, ending in
            ' _L and _P. Its single A3 to A0 positions are written into the landscape entries.
            ' Each lookup that finds nothing is skipped rather than adding a new entry, so A4
            ' portrait and the five landscape sizes are the only ones that can change.
            startPoint = StartPos.LookupByPaperSize(EPaperSize.IsoA4Wide)
            If startPoint IsNot Nothing Then
                startPoint.StartX = .PosX_A4_L
                startPoint.StartY = .PosY_A4_L
            End If

            startPoint = StartPos.LookupByPaperSize(EPaperSize.IsoA4Tall)
            If startPoint IsNot Nothing Then
                startPoint.StartX = .PosX_A4_P
                startPoint.StartY = .PosY_A4_P
            End If

            startPoint = StartPos.LookupByPaperSize(EPaperSize.IsoA3Wide)
            If startPoint IsNot Nothing Then
                startPoint.StartX = .PosX_A3
                startPoint.StartY = .PosY_A3
            End If

            startPoint = StartPos.LookupByPaperSize(EPaperSize.IsoA2Wide)
            If startPoint IsNot Nothing Then
                startPoint.StartX = .PosX_A2
                startPoint.StartY = .PosY_A2
            End If

            startPoint = StartPos.LookupByPaperSize(EPaperSize.IsoA1Wide)
            If startPoint IsNot Nothing Then
                startPoint.StartX = .PosX_A1
                startPoint.StartY = .PosY_A1
            End If

            startPoint = StartPos.LookupByPaperSize(EPaperSize.IsoA0Wide)
            If startPoint IsNot Nothing Then
                startPoint.StartX = .PosX_A0
                startPoint.StartY = .PosY_A0
            End If

            ' Set last, after every value is copied. It differs from the DefaultValue of 0, so a
            ' later save writes it, and reading that file back gives 1.
            FilePrefsVersion = 1
        End With

    End Sub

#End Region

End Class

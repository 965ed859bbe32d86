Imports System.ComponentModel
Imports VALRETIA.Framework.Interfaces

''' <summary>
''' Options of the tool (used by VALRETIATool, SECommand,
''' ToolCommands and ToolComand_ExportERP, on ToolsBase's ToolOptions as DimEdit does): the private options
''' under AppData\TeldaVio\SE_Tools and the global preferences ExpERP.xml with the output setup
''' (OutputOptions) and the field setup (TransferOptions).
''' </summary>
Friend Class MyProgramOptions
    Inherits VALRETIA.ToolsBase.ToolOptions

    Private _PrivateOptions As ToolPrivateOptions
    Private _PrefsOutput As OutputOptions
    Private _PrefsTransfer As TransferOptions

    Public Sub New(ByVal privateSubPath As String, ByVal globalPath As String, ByVal toolName As String)
        MyBase.New(privateSubPath, globalPath, toolName)
        ErrorMessage = ""
        _PrivateOptions = New ToolPrivateOptions
        _Options.AddPrivateOption(_PrivateOptions)
        _Options.InitializePrivate()
        _PrefsOutput = New OutputOptions
        _PrefsTransfer = New TransferOptions
        If OptionsFilename <> "" And globalPath <> "" Then
            _Options.AddGlobalOption(_PrefsOutput)
            _Options.AddGlobalOption(_PrefsTransfer)
            RereadGlobal()
        End If
    End Sub

    ''' <summary>Error of the last read of the global preferences ("" when there is none).</summary>
    Friend Property ErrorMessage As String

    Friend ReadOnly Property PrivateConfig As ToolPrivateOptions
        Get
            Return _PrivateOptions
        End Get
    End Property

    Friend ReadOnly Property PrefsOutput As OutputOptions
        Get
            Return _PrefsOutput
        End Get
    End Property

    Friend ReadOnly Property PrefsTransfer As TransferOptions
        Get
            Return _PrefsTransfer
        End Get
    End Property

    ''' <summary>Reads the global preferences file again into PrefsOutput and PrefsTransfer.</summary>
    Friend Sub RereadGlobal()
        If GlobalPath = "" Then Return
        _GlobalPrefError = Not _Options.InitializeGlobal(False)
        ErrorMessage = If(_GlobalPrefError And IO.File.Exists(GlobalPrefsFilename), _Options.GlobalError, "")
    End Sub

End Class

''' <summary>
''' Output setup of the export: target folder, file modes and names, separators, titles and the
''' exclusion patterns (custom property patterns Name="value", Name=* or Name="").
''' </summary>
<Category("VALRETIAToolGlobalPreferences")>
Public Class OutputOptions
    Implements ITransferOutputOptions, ICloneable

    Public Property TargetPath As String = "" Implements ITransferOutputOptions.TargetPath
    Public Property OutputGeneralMode As ITransferOutputOptions.EOutputMode = ITransferOutputOptions.EOutputMode.SeparateNodesAndBOM Implements ITransferOutputOptions.OutputGeneralMode
    Public Property OutputEncoding As String = "UTF-8" Implements ITransferOutputOptions.OutputEncoding
    Public Property OutputNodesMode As ITransferOutputOptions.EOutputNodeMode = ITransferOutputOptions.EOutputNodeMode.AllInOneFile Implements ITransferOutputOptions.OutputNodesMode
    Public Property OutputBomMode As ITransferOutputOptions.EOutputBomMode = ITransferOutputOptions.EOutputBomMode.AllInOneFile Implements ITransferOutputOptions.OutputBomMode
    Public Property DoBOMBottomUp As Boolean Implements ITransferOutputOptions.DoBOMBottomUp
    Public Property DeleteExistingFiles As Boolean Implements ITransferOutputOptions.DeleteExistingFiles
    Public Property DoTrailingSeparators As Boolean Implements ITransferOutputOptions.DoTrailingSeparators
    Public Property NodeFilePattern As String = "" Implements ITransferOutputOptions.NodeFilePattern
    Public Property BomFilePattern As String = "" Implements ITransferOutputOptions.BomFilePattern
    Public Property NodeSectionName As String = "[NODES]" Implements ITransferOutputOptions.NodeSectionName
    Public Property EnableNodeHeader As Boolean = True Implements ITransferOutputOptions.EnableNodeHeader
    Public Property EnableFieldTitles As Boolean Implements ITransferOutputOptions.EnableFieldTitles
    Public Property OneFieldPerLine As Boolean Implements ITransferOutputOptions.OneFieldPerLine
    Public Property NodeFieldSeparator As String = ";" Implements ITransferOutputOptions.NodeFieldSeparator
    Public Property NodeTitleSeparator As String = "=" Implements ITransferOutputOptions.NodeTitleSeparator
    Public Property BomSectionName As String = "[BOM]" Implements ITransferOutputOptions.BomSectionName
    Public Property EnableBomHeader As Boolean = True Implements ITransferOutputOptions.EnableBomHeader
    Public Property EnableBomTitles As Boolean Implements ITransferOutputOptions.EnableBomTitles
    Public Property OneBomFieldPerLine As Boolean Implements ITransferOutputOptions.OneBomFieldPerLine
    Public Property BomFieldSeparator As String = ";" Implements ITransferOutputOptions.BomFieldSeparator
    Public Property BomTitleSeparator As String = "=" Implements ITransferOutputOptions.BomTitleSeparator

    ''' <summary>Write the node (element) data; without it only the BOM is written.</summary>
    Public Property DoNodeOutput As Boolean = True
    ''' <summary>Read the global preferences again before every export.</summary>
    Public Property RereadPreferences As Boolean
    ''' <summary>Format numbers and dates with the current culture instead of the invariant one.</summary>
    Public Property UseCurrentCulture As Boolean
    Public Property ShowReadyMessage As Boolean = True
    ''' <summary>Custom property patterns: a matching element is not exported.</summary>
    Public Property ExcludePatternsForElements As New List(Of String)
    ''' <summary>Custom property patterns: the children of a matching assembly are not exported.</summary>
    Public Property ExcludePatternsForChildren As New List(Of String)

    ''' <summary>A copy for one export, so the formatter may set modes without changing the preferences.</summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return Me.MemberwiseClone()
    End Function

End Class

''' <summary>
''' Field setup of the export: the element (node) fields, the structure (BOM) fields and the fields
''' that give an element its ID (0) and revision (1). The fields are stored as TransferFieldSetting
''' (XmlSerializer cannot write Framework's TransferField, a class nested in an interface); InitLists
''' numbers them and hands them out as TransferFields.
''' </summary>
<Category("VALRETIAToolGlobalPreferences")>
Public Class TransferOptions
    Implements ITransferOptions

    Public Property ElementFields As New List(Of TransferFieldSetting)
    Public Property StructureFields As New List(Of TransferFieldSetting)
    Public Property IDFields As New List(Of TransferFieldSetting)
    Public Property AllowMultipleRevisions As Boolean Implements ITransferOptions.AllowMultipleRevisions

    Private _ElementFieldList As List(Of ITransferOptions.TransferField)
    Private _StructureFieldList As List(Of ITransferOptions.TransferField)

    Private Property ITransferOptions_ElementFieldList As List(Of ITransferOptions.TransferField) Implements ITransferOptions.ElementFields
        Get
            If _ElementFieldList Is Nothing Then _ElementFieldList = ToTransferFields(ElementFields)
            Return _ElementFieldList
        End Get
        Set(value As List(Of ITransferOptions.TransferField))
            _ElementFieldList = value
        End Set
    End Property

    Private Property ITransferOptions_StructureFieldList As List(Of ITransferOptions.TransferField) Implements ITransferOptions.StructureFields
        Get
            If _StructureFieldList Is Nothing Then _StructureFieldList = ToTransferFields(StructureFields)
            Return _StructureFieldList
        End Get
        Set(value As List(Of ITransferOptions.TransferField))
            _StructureFieldList = value
        End Set
    End Property

    Private Shared Function ToTransferFields(settings As List(Of TransferFieldSetting)) As List(Of ITransferOptions.TransferField)
        Dim list As New List(Of ITransferOptions.TransferField)
        If settings Is Nothing Then Return list
        For i As Integer = 0 To settings.Count - 1
            Dim f As ITransferOptions.TransferField = settings(i)
            f.FieldID = i
            list.Add(f)
        Next
        Return list
    End Function

    ''' <summary>
    ''' Checks every field against the valid source elements and types and numbers the fields;
    ''' returns "" or one line per wrong field.
    ''' </summary>
    Public Function InitLists(ValidNodeElements As List(Of String), ValidBOMElements As List(Of String), ValidSourceTypes As List(Of String)) As String Implements ITransferOptions.InitLists
        Dim errors As New System.Text.StringBuilder
        _ElementFieldList = ToTransferFields(ElementFields)
        _StructureFieldList = ToTransferFields(StructureFields)
        CheckFields("Element", _ElementFieldList, ValidNodeElements, ValidSourceTypes, errors)
        CheckFields("Structure", _StructureFieldList, ValidBOMElements, ValidSourceTypes, errors)
        CheckFields("ID", ToTransferFields(IDFields), ValidNodeElements, ValidSourceTypes, errors)
        Return errors.ToString
    End Function

    Private Shared Sub CheckFields(kind As String, fields As List(Of ITransferOptions.TransferField), validElements As List(Of String), validTypes As List(Of String), errors As System.Text.StringBuilder)
        For i As Integer = 0 To fields.Count - 1
            Dim f As ITransferOptions.TransferField = fields(i)
            If Not validElements.Contains(f.SourceElement) Then
                errors.AppendLine(String.Format("{0} field {1}: unknown source element '{2}'", kind, i, f.SourceElement))
            End If
            If f.SourceType <> "" AndAlso Not validTypes.Contains(f.SourceType.ToUpper) Then
                errors.AppendLine(String.Format("{0} field {1}: unknown source type '{2}'", kind, i, f.SourceType))
            End If
        Next
    End Sub

End Class

''' <summary>
''' One field of the preferences (element name "TransferField"): where the value comes from
''' (SourceElement, SourceName with an optional "(default)", SourceType), its title (Name) and its
''' output format (TargetFormat). It is used as a TransferField.
''' </summary>
<System.Xml.Serialization.XmlType("TransferField")>
Public Class TransferFieldSetting
    Public Property SourceElement As String = ""
    Public Property SourceName As String = ""
    Public Property SourceType As String = ""
    Public Property Name As String = ""
    Public Property Description As String = ""
    Public Property TargetFormat As String = ""

    Public Shared Widening Operator CType(ByVal s As TransferFieldSetting) As ITransferOptions.TransferField
        If s Is Nothing Then Return Nothing
        Return New ITransferOptions.TransferField With {.SourceElement = s.SourceElement, .SourceName = s.SourceName, .SourceType = s.SourceType,
                                                         .Name = s.Name, .Description = s.Description, .TargetFormat = s.TargetFormat}
    End Operator
End Class

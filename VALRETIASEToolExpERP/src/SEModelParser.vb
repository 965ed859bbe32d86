Imports System.Globalization
Imports VALRETIA.Framework.Interfaces
Imports VALRETIA.Framework.Text
Imports VALRETIA.SETool.ExpERP.SolidEdge.Model
Imports TransferElement = VALRETIA.Framework.Interfaces.ITransferOptions.TransferElement
Imports TransferField = VALRETIA.Framework.Interfaces.ITransferOptions.TransferField
Imports TransferFieldData = VALRETIA.Framework.Interfaces.ITransferOptions.TransferFieldData

''' <summary>
''' Input side of the export (used by ToolComand_ExportERP,
''' TransferHandler, OutputFormatter and SETransferElement): reads the top document and, for an
''' assembly, its structure with SEAssemblyInfoParser, and answers the formatter's value requests
''' through SETransferElement.
''' </summary>
Friend Class SEModelParser
    Implements ITransferInputParser

    ''' <summary>Source elements of element (node) fields.</summary>
    Public Enum ESourceNode
        NODE
        FILE
        PROP
        CPROP
        MAT
        CONSTANT
        [CONST]
    End Enum

    ''' <summary>Source elements of structure (BOM) fields; "BL_" stands for "BL." in the preferences.</summary>
    Public Enum ESourceBOM
        BL
        PARENT
        CONSTANT
        [CONST]
        BL_USER
        BL_OCC
    End Enum

    ''' <summary>Source types of the fields (upper case in the preferences; empty = STRING).</summary>
    Public Enum ESourceType
        [STRING]
        BOOL
        [DATE]
        INT
        [DOUBLE]
    End Enum

    Private Shared _Locals As NLS
    ''' <summary>Language texts for the readers' messages (also given to SETransferElement).</summary>
    Public Shared Property Locals As NLS
        Get
            Return _Locals
        End Get
        Set(value As NLS)
            _Locals = value
            SETransferElement.Local = value
        End Set
    End Property

    Private _TConfig As TransferOptions
    Private _OutOptions As OutputOptions
    Private _Formater As ValueFormater
    Private _TopElement As SETransferElement
    Private _FormatProvider As CultureInfo = CultureInfo.InvariantCulture
    Private _ElementDict As New Dictionary(Of OccurrenceDocumentInfo, SETransferElement)
    Private _AsmNodes As New Dictionary(Of SETransferElement, OccurrenceNodeInfo)

    Public Sub New(ByVal TOptions As TransferOptions, ByVal OOptions As OutputOptions, ByVal formater As ValueFormater)
        _TConfig = TOptions
        _OutOptions = OOptions
        _Formater = formater
        _Formater.FormatProvider = _FormatProvider
        ErrText = ""
        ElementList = New List(Of TransferElement)
        UniqueAsmElementList = New List(Of TransferElement)
        SkippedElements = New List(Of String)
        SkippedStructures = New List(Of String)
        ErrText = _TConfig.InitLists(ValidNodeElements(), ValidBomElements(), [Enum].GetNames(GetType(ESourceType)).ToList)
    End Sub

    Friend Shared Function ValidNodeElements() As List(Of String)
        Return [Enum].GetNames(GetType(ESourceNode)).ToList
    End Function

    ''' <summary>BL, PARENT, CONSTANT, CONST, BL.USER, BL.OCC and BL./PARENT. with PROP, CPROP, FILE.</summary>
    Friend Shared Function ValidBomElements() As List(Of String)
        Dim list As List(Of String) = [Enum].GetNames(GetType(ESourceBOM)).Select(Function(n) n.Replace("_", ".")).ToList
        For Each prefix As String In {ESourceBOM.BL.ToString, ESourceBOM.PARENT.ToString}
            For Each sub_ As ESourceNode In {ESourceNode.PROP, ESourceNode.CPROP, ESourceNode.FILE}
                list.Add(prefix & "." & sub_.ToString)
            Next
        Next
        Return list
    End Function

#Region "ITransferInputParser"
    Public ReadOnly Property TConfig As ITransferOptions Implements ITransferInputParser.TConfig
        Get
            Return _TConfig
        End Get
    End Property

    ''' <summary>The top document of the export.</summary>
    Public Property TopElement As SETransferElement
        Get
            Return _TopElement
        End Get
        Set(value As SETransferElement)
            _TopElement = value
        End Set
    End Property

    Private Property ITransferInputParser_TopElement As TransferElement Implements ITransferInputParser.TopElement
        Get
            Return _TopElement
        End Get
        Set(value As TransferElement)
            _TopElement = CType(value, SETransferElement)
        End Set
    End Property

    Public Property ElementList As List(Of TransferElement) Implements ITransferInputParser.ElementList
    Public Property UniqueAsmElementList As List(Of TransferElement) Implements ITransferInputParser.UniqueAsmElementList
    Public Property NodeCount As Integer Implements ITransferInputParser.NodeCount
    Public Property BomLevelMax As Integer Implements ITransferInputParser.BomLevelMax
    Public Property ErrText As String Implements ITransferInputParser.ErrText

    Public Property FormatProvider As CultureInfo Implements ITransferInputParser.FormatProvider
        Get
            Return _FormatProvider
        End Get
        Set(value As CultureInfo)
            _FormatProvider = value
            _Formater.FormatProvider = value
        End Set
    End Property

    ''' <summary>Occurrences left out by the exclusion rules (one text each).</summary>
    Public Property SkippedElements As List(Of String)
    ''' <summary>Assemblies whose children were left out (one text each).</summary>
    Public Property SkippedStructures As List(Of String)

    ''' <summary>
    ''' Reads the top document: a part or sheet metal part is the only element; an assembly is
    ''' traversed (every occurrence, documents collected, BOM exclusions, user quantities) and gives
    ''' one element per document and one BOM per unique assembly.
    ''' </summary>
    Public Function ReadInputItems() As Boolean Implements ITransferInputParser.ReadInputItems
        ElementList.Clear()
        UniqueAsmElementList.Clear()
        SkippedElements.Clear()
        SkippedStructures.Clear()
        _ElementDict.Clear()
        _AsmNodes.Clear()
        If _TopElement Is Nothing OrElse _TopElement.ModelType = SETransferElement.ESEModelType.Undefined Then
            ErrText = "No top element"
            Return False
        End If

        If _TopElement.ModelType <> SETransferElement.ESEModelType.Assembly Then
            _ElementDict.Add(_TopElement.ElementDocInfo, _TopElement)
            ElementList.Add(_TopElement)
            NodeCount = ElementList.Count
            BomLevelMax = 0
            Return True
        End If

        Dim asmDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument = TryCast(_TopElement.SEModelDoc, SolidEdgeAssembly_VALRETIA.AssemblyDocument)
        Dim options As New AssemblyParserOptions With {
            .SEVersion = SEVersionOfTop(),
            .CollectSEDocuments = True,
            .EnableBomExclusions = True,
            .EnableUserDefinedQuantity = True,
            .EnableOccurrenceUserProperties = TConfig.StructureFields.Any(Function(f) f.SourceElement = "BL.USER"),
            .VisitEachNode = True}
        Dim parser As New SEAssemblyInfoParser(options, New OccurrenceInfoFilterEx(_OutOptions))
        If Not parser.TraverseAssembly(asmDoc) Then
            ErrText = If(String.IsNullOrEmpty(parser.ErrorMessage), "Assembly not read", parser.ErrorMessage)
            Return False
        End If

        Dim summary As AssemblyParserSummary = parser.ParserSummary
        ' The top document of the traversal is the export's top element.
        _ElementDict.Add(summary.TopDocument, _TopElement)
        For Each docInfo As OccurrenceDocumentInfo In summary.DocumentInfos.Values
            If docInfo Is summary.TopDocument Then Continue For
            _ElementDict.Add(docInfo, New SETransferElement(docInfo, _TConfig, _Formater))
        Next
        ElementList.AddRange(_ElementDict.Values)

        For Each node As OccurrenceNodeInfo In summary.UniqueAsmNodes
            Dim el As SETransferElement = Nothing
            If _ElementDict.TryGetValue(node.OccurrenceDocument, el) AndAlso el.HasBom AndAlso Not _AsmNodes.ContainsKey(el) Then
                _AsmNodes.Add(el, node)
                UniqueAsmElementList.Add(el)
            End If
        Next

        SkippedElements.AddRange(summary.ExcludedOccurrences)
        SkippedStructures.AddRange(summary.ExcludedSubStructures)
        NodeCount = ElementList.Count
        BomLevelMax = summary.MaximalLevelCount
        Return True
    End Function

    ''' <summary>One value per element field of the element.</summary>
    Public Function ReadInputNodeValuesForItem(ByVal Item As TransferElement) As List(Of TransferFieldData) Implements ITransferInputParser.ReadInputNodeValuesForItem
        Dim result As New List(Of TransferFieldData)
        Dim el As SETransferElement = CType(Item, SETransferElement)
        For Each field As TransferField In TConfig.ElementFields
            Dim data As New TransferFieldData With {.FieldID = field.FieldID}
            el.GetElementValue(CopyOf(field), data)
            result.Add(data)
        Next
        TakeErrors(el)
        Return result
    End Function

    ''' <summary>One row per unique child of the assembly, one value per structure field.</summary>
    Public Function ReadInputBomValuesForItem(ByVal Item As TransferElement) As List(Of List(Of TransferFieldData)) Implements ITransferInputParser.ReadInputBomValuesForItem
        Dim rows As New List(Of List(Of TransferFieldData))
        Dim parent As SETransferElement = CType(Item, SETransferElement)
        Dim node As OccurrenceNodeInfo = Nothing
        If parent Is Nothing OrElse Not _AsmNodes.TryGetValue(parent, node) Then Return rows
        For Each child As OccurrenceNodeInfo In node.UniqueChildren.Values
            Dim childEl As SETransferElement = Nothing
            If Not _ElementDict.TryGetValue(child.OccurrenceDocument, childEl) Then Continue For
            Dim row As New List(Of TransferFieldData)
            For Each field As TransferField In TConfig.StructureFields
                Dim data As New TransferFieldData With {.FieldID = field.FieldID}
                childEl.GetStructureValue(node, childEl, CopyOf(field), _ElementDict, data)
                row.Add(data)
            Next
            TakeErrors(childEl)
            rows.Add(row)
        Next
        Return rows
    End Function

    Public Function ReadInputBomValuesForTopElement(ByVal TopElement As TransferElement) As List(Of List(Of TransferFieldData)) Implements ITransferInputParser.ReadInputBomValuesForTopElement
        Return ReadInputBomValuesForItem(TopElement)
    End Function
#End Region

    ''' <summary>
    ''' The readers may set the source type of the field they get (BOOL, DATE, INT); they get a copy,
    ''' so the shared configuration keeps its own.
    ''' </summary>
    Private Shared Function CopyOf(field As TransferField) As TransferField
        Return New TransferField(field) With {.FieldID = field.FieldID, .Name = field.Name, .Description = field.Description,
                                              .TargetFormat = field.TargetFormat, .Translator = field.Translator}
    End Function

    Private Sub TakeErrors(el As SETransferElement)
        If Not String.IsNullOrEmpty(el.ErrorText) Then
            ErrText &= If(ErrText = "", "", vbCrLf) & el.ErrorText
            el.ErrorText = ""
        End If
    End Sub

    Private Function SEVersionOfTop() As Integer
        Try
            Return CInt(VALRETIATool.SEApplication.Version.Split("."c)(0))
        Catch ex As Exception
            Return 0
        End Try
    End Function

End Class

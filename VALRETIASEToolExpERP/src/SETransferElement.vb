' Wraps one Solid Edge occurrence (part, sheet metal, assembly, assembly family member, or an
' internal/structure element without its own document) and reads transfer field values from it.
' The constructor sorts the occurrence into a model type and file name. It then computes ID and
' Rev from the transfer options' ID fields, which go through the same GetElementValue dispatcher
' used for ordinary fields. GetStructureValue reads bill-of-materials fields for one child of an
' assembly node: BL fields are merged over every unique child with the same ID and full name,
' using the nested TransferFieldDataEx accumulator. Both entry points catch reader exceptions,
' store a localized message in ErrorText and log it, rather than rethrowing.
Imports log4net
Imports VALRETIA.Framework.Bom
Imports TransferField = VALRETIA.Framework.Interfaces.ITransferOptions.TransferField
Imports TransferFieldData = VALRETIA.Framework.Interfaces.ITransferOptions.TransferFieldData
Imports VALRETIA.Framework.Text
Imports VALRETIA.Framework.Units
Imports VALRETIA.SETool.ExpERP.SEModelParser
Imports VALRETIA.SETool.ExpERP.SolidEdge.Model
Imports VALRETIA.SolidEdge.Basic
Imports VALRETIA.Utils.COM
Imports SolidEdgeAssembly_VALRETIA
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgePart_VALRETIA

''' <summary>
''' One instance per occurrence document; instances are looked up by OccurrenceDocumentInfo in the
''' dictionary passed to GetStructureValue, so parent and child values can be read across elements.
''' </summary>
Friend Class SETransferElement
    Inherits VALRETIA.Framework.Interfaces.ITransferOptions.TransferElement

    ''' <summary>
    ''' Part and Sheet come from the document type; Assembly and AssemblyFamily from assembly
    ''' documents. Undefined remains when there is no document or the type is not matched, and then
    ''' no ID is read.
    ''' </summary>
    Enum ESEModelType
        Undefined
        Part
        Sheet
        Assembly
        AssemblyFamily
    End Enum

    Dim _ModelType As ESEModelType
    Dim _ModelDoc As SolidEdgeDocument = Nothing
    Dim _OccDocElement As OccurrenceDocumentInfo = Nothing
    ''' <summary>
    ''' Holds the bare file path; the family member suffix is kept separately in _FamilyElementName
    ''' and appended only by Fullname and Filename.
    ''' </summary>
    Dim _Fullname As String
    Dim _FamilyElementName As String

    Dim _Formater As ValueFormater
    Dim _Logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Shared by all instances; when it is Nothing, GetLocalString falls back to formatting the
    ''' built-in default text.
    ''' </summary>
    Friend Shared Property Local As NLS
    Dim _IsInternal As Boolean
    Dim _IsWeldAssembly As Boolean
    Dim _ErrorText As String
    Dim _WarningText As String

    ''' <summary>
    ''' Leaves the element without an occurrence or document, so ModelType keeps its default of
    ''' Undefined and ID and Rev are not computed.
    ''' </summary>
    Public Sub New(formater As ValueFormater)
        ErrorText = ""
        WarningText = ""
        _Formater = formater
    End Sub

    Public Sub New(OccElement As OccurrenceDocumentInfo, TOptions As Framework.Interfaces.ITransferOptions, formater As ValueFormater)
        ErrorText = ""
        WarningText = ""
        _Formater = formater

        ' With no occurrence, the element stays Undefined and no ID is read.
        If OccElement Is Nothing Then
            Return
        End If
        _OccDocElement = OccElement

        _ModelType = ESEModelType.Undefined
        _Fullname = ""
        _FamilyElementName = ""

        ' Structure and internal elements have no document of their own, so they are typed from
        ' IsAssembly alone and later take the internal branch that sets ID from the file name.
        If OccElement.IsStructureElement Or OccElement.IsInternal Then
            _ModelDoc = Nothing
            _IsInternal = True
            '' Structure element: set as part - => so far no use for type
            _ModelType = ESEModelType.Part
            If OccElement.IsAssembly Then
                _ModelType = ESEModelType.Assembly
            End If
        Else
            _ModelDoc = _OccDocElement.SEDocument
            ' Without a document the model type stays Undefined and the constructor ends before
            ' any ID is read.
            If _ModelDoc Is Nothing Then Return

            ' Document types other than these three leave ModelType Undefined, which skips
            ' GetElementID below.
            Select Case _ModelDoc.Type
                Case DocumentTypeConstants.igPartDocument
                    _ModelType = ESEModelType.Part
                    _Fullname = _ModelDoc.FullName
                Case DocumentTypeConstants.igSheetMetalDocument
                    _ModelType = ESEModelType.Sheet
                    _Fullname = _ModelDoc.FullName
                Case DocumentTypeConstants.igAssemblyDocument
                    _ModelType = ESEModelType.Assembly
                    ' Assemblies take the occurrence's FullFileName rather than the document's
                    ' FullName; for families, the member name is added to Fullname and Filename
                    ' later.
                    _Fullname = OccElement.FullFileName
                    If OccElement.IsAssemblyFamily Then
                        _ModelType = ESEModelType.AssemblyFamily
                        '' Here the row name is not set from document index
                        _FamilyElementName = OccElement.FamilyMember
                    End If
                    ' Only the assembly branch sets the weldment flag and HasBom; parts and sheets
                    ' leave HasBom untouched.
                    _IsWeldAssembly = OccElement.IsWeldment
                    HasBom = True
            End Select
        End If

        ' Internal elements are identified by file name and FileKey instead of the configured ID
        ' fields, and they return before GetElementID.
        If _IsInternal Then
            ID = _OccDocElement.FileName
            HasBom = _OccDocElement.IsAssembly
            _Fullname = ElementDocInfo.FileKey
            Key = _Fullname
            Return
        End If

        ' A failing ID read is shown as a critical message box, and construction still completes,
        ' so ID and Rev may be left unset.
        If Not _ModelType = ESEModelType.Undefined Then
            Try
                GetElementID(TOptions)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Uses the NLS table when Local is set. Otherwise it fills {0} and {1} of the default text,
    ''' for example "Error reading {0}: {1}" with "Mass" and "timeout" gives "Error reading Mass:
    ''' timeout". A format error, such as a {2} placeholder, returns the raw default text with "???"
    ''' appended.
    ''' </summary>
    Friend Function GetLocalString(messageKey As String, messageDefault As String, p1 As String, p2 As String) As Object
        Dim msg As Object
        Dim nlsResult As Integer
        If Local IsNot Nothing Then
            msg = Local.GetNLString(messageKey, nlsResult, p1, p2)
        Else
            Try
                msg = String.Format(messageDefault, p1, p2)
            Catch ex As Exception
                msg = messageDefault & "???"
            End Try
        End If
        Return msg
    End Function

    Public ReadOnly Property ModelType As ESEModelType
        Get
            Return _ModelType
        End Get
    End Property

    Public ReadOnly Property SEModelDoc As SolidEdgeDocument
        Get
            Return _ModelDoc
        End Get
    End Property

    Public ReadOnly Property Fullname As String
        Get
            ' For family members the member name follows a "!", for example "dir\frame.asm" with
            ' member "M1" gives "dir\frame.asm!M1"; without a member the path is returned alone.
            Return _Fullname + IIf(_FamilyElementName = "", "", "!" & _FamilyElementName)
        End Get
    End Property

    ReadOnly Property Filename As String
        Get
            ' Same suffix rule as Fullname, but only the file name part of the path is kept.
            Return IO.Path.GetFileName(_Fullname) + IIf(_FamilyElementName = "", "", "!" & _FamilyElementName)
        End Get
    End Property

    ReadOnly Property FileNameOnly As String
        Get
            ' Drops both the extension and any family member suffix, since only _Fullname is used.
            Return IO.Path.GetFileNameWithoutExtension(_Fullname)
        End Get
    End Property

    Public ReadOnly Property ElementDocInfo As OccurrenceDocumentInfo
        Get
            Return _OccDocElement
        End Get
    End Property

    ReadOnly Property IsInternal As Boolean
        Get
            Return _IsInternal
        End Get
    End Property

    ReadOnly Property IsWeldAssembly As Boolean
        Get
            Return _IsWeldAssembly
        End Get
    End Property

    Public Property ErrorText As String
        Get
            Return _ErrorText
        End Get
        Set(value As String)
            _ErrorText = value
        End Set
    End Property

    Public Property WarningText As String
        Get
            Return _WarningText
        End Get
        Set(value As String)
            _WarningText = value
        End Set
    End Property

#Region "TransferElement Implementations"
    ''' <summary>
    ''' Dispatches on the field's SourceElement name. MAT uses the material reader for parts and
    ''' sheets and the physical reader for plain assemblies; AssemblyFamily and Undefined get an
    ''' empty value. CONSTANT and CONST copy TargetFormat as a literal. An unknown source is only
    ''' logged and leaves FieldData unchanged.
    ''' </summary>
    Public Overloads Sub GetElementValue(Field As TransferField, FieldData As TransferFieldData)
        Try
            Dim elementName As String = Field.SourceElement
            Select Case elementName
                Case ESourceNode.NODE.ToString
                    GetElementNodeValue(Field, FieldData)
                Case ESourceNode.FILE.ToString
                    GetElementFileValue(Field, FieldData)
                Case ESourceNode.PROP.ToString
                    GetElementPropValue(Field, FieldData)
                Case ESourceNode.CPROP.ToString
                    GetElementCustomPropValue(Field, FieldData)
                Case ESourceNode.MAT.ToString
                    If ModelType = ESEModelType.Part Or ModelType = ESEModelType.Sheet Then
                        GetElementMaterialValue(Field, FieldData)
                    ElseIf ModelType = ESEModelType.Assembly Then
                        GetElementAsmPhysicalValue(Field, FieldData)
                    Else
                        FieldData.OutValue = ""
                    End If
                Case ESourceNode.CONSTANT.ToString, ESourceNode.CONST.ToString
                    FieldData.OutValue = Field.TargetFormat
                Case Else
                    _Logger.Warn("Unknown source element: " & Field.SourceElement)
            End Select
        Catch ex As Exception
            ' Readers throw NotImplementedException for unknown field names after writing
            ' SourceDefault into OutValue, so the default survives here and only ErrorText records
            ' the problem.
            ErrorText = GetLocalString("Parse.ReadingError", "Error reading {0}: {1}", Field.ToString, ex.Message)
            _Logger.Error(ErrorText)
        End Try
    End Sub

    ''' <summary>
    ''' AsmOccInfo is the assembly node, and SubTrElement is the child element whose
    ''' bill-of-materials line is being filled. BL merges values from all matching children of the
    ''' node. PARENT reads the assembly's own ID or Rev only when AsmLevel is 0 or more; otherwise
    ''' FieldData is left as it was.
    ''' </summary>
    Public Overloads Sub GetStructureValue(AsmOccInfo As OccurrenceNodeInfo, SubTrElement As SETransferElement, Field As TransferField, TransElementDict As Dictionary(Of OccurrenceDocumentInfo, SETransferElement), FieldData As TransferFieldData)
        Try
            Dim elementName As String = Field.SourceElement
            Select Case elementName
                Case ESourceBOM.BL.ToString
                    GetBomLineValueExpanded(AsmOccInfo, SubTrElement, ESourceBOM.BL, Field, TransElementDict, FieldData, Nothing)
                Case ESourceBOM.PARENT.ToString
                    If AsmOccInfo.AsmLevel >= 0 Then
                        GetNodeInfoValue(AsmOccInfo, Field, TransElementDict, FieldData)
                    End If
                Case ESourceBOM.CONSTANT.ToString, ESourceBOM.CONST.ToString
                    FieldData.OutValue = Field.TargetFormat
                Case Else
                    ' Handles dotted forms such as "BL.PROP" or "PARENT.CPROP": the text after the
                    ' first dot selects the reader, and a copy of the field carrying that text as
                    ' SourceElement is passed to it.
                    Dim firstLevel As String = ESourceBOM.BL.ToString & "."
                    Dim parentLevel As String = ESourceBOM.PARENT.ToString & "."
                    If Field.SourceElement.StartsWith(firstLevel) Or Field.SourceElement.StartsWith(parentLevel) Then
                        Dim trEl As SETransferElement = Nothing
                        Dim sourceElementName As String = Field.SourceElement.Substring(Field.SourceElement.IndexOf("."c) + 1)
                        Dim subField As New TransferField(Field)
                        subField.Name = Field.Name
                        subField.SourceElement = sourceElementName
                        '' Same module will restore - dirty
                        Try
                            If Field.SourceElement.StartsWith(firstLevel) Then
                                ' Substring(3) strips the "BL_" prefix of the enum names, so
                                ' "BL.USER" and "BL.OCC" skip the single-child lookup because they
                                ' merge over children themselves.
                                If Not sourceElementName = ESourceBOM.BL_USER.ToString.Substring(3) And Not sourceElementName = ESourceBOM.BL_OCC.ToString.Substring(3) Then
                                    '' get the subelement here
                                    For Each cld As OccurrenceNodeInfo In AsmOccInfo.UniqueChildren.Values
                                        ' The dictionary indexer throws if a child has no element;
                                        ' the empty catch below absorbs that and leaves trEl
                                        ' Nothing.
                                        Dim clTrEl = TransElementDict(cld.OccurrenceDocument)
                                        '' same element in tree
                                        If clTrEl.ID = SubTrElement.ID AndAlso clTrEl.Fullname = SubTrElement.Fullname Then
                                            trEl = clTrEl
                                            Exit For
                                        End If
                                    Next
                                End If
                            ElseIf Field.SourceElement.StartsWith(parentLevel) Then
                                If AsmOccInfo.AsmLevel >= 0 Then
                                    '' Get the parent asm elemnt
                                    trEl = TransElementDict(AsmOccInfo.OccurrenceDocument)
                                End If
                            End If
                        Catch ex As Exception

                        End Try

                        ' If no element was found, the PROP, CPROP and FILE cases write nothing,
                        ' so FieldData keeps its previous contents.
                        Select Case sourceElementName
                            Case ESourceNode.PROP.ToString
                                If Not trEl Is Nothing Then trEl.GetElementPropValue(subField, FieldData)
                            Case ESourceNode.CPROP.ToString
                                If Not trEl Is Nothing Then trEl.GetElementCustomPropValue(subField, FieldData)
                            Case ESourceNode.FILE.ToString
                                If Not trEl Is Nothing Then trEl.GetElementFileValue(subField, FieldData)
                            Case ESourceBOM.BL_USER.ToString.Substring(3)
                                GetBomLineValueExpanded(AsmOccInfo, SubTrElement, ESourceBOM.BL_USER, Field, TransElementDict, FieldData, Nothing)
                            Case ESourceBOM.BL_OCC.ToString.Substring(3)
                                GetBomLineValueExpanded(AsmOccInfo, SubTrElement, ESourceBOM.BL_OCC, subField, TransElementDict, FieldData, Nothing)
                            Case Else
                                _Logger.Warn("Unknown source element: " & Field.SourceElement)
                        End Select
                    Else
                        _Logger.Warn("Unknown source element: " & Field.SourceElement)
                    End If
            End Select
        Catch ex As Exception
            ErrorText = GetLocalString("Parse.ReadingError", "Error reading {0}: {1}", Field.ToString, ex.Message)
            _Logger.Error(ErrorText)
        End Try
    End Sub

    Public Overrides Function ToString() As String
        Return $"TransferElement: ID={ID}, REV={Rev}, Type={ModelType}"
    End Function
#End Region

#Region "Value Readers"
    ''' <summary>
    ''' Reads values of the element itself. For "ishardware", the shared Field is switched to BOOL
    ''' before formatting, and that change stays on the field for later calls.
    ''' </summary>
    Private Sub GetElementNodeValue(Field As TransferField, ByRef FieldData As TransferFieldData)
        Dim n As String = Field.SourceNameString.ToLower
        Select Case n
            Case "id", "elementid"
                FieldData.InValue = ID
                _Formater.FormatValue(FieldData.InValue, FieldData, Field)
            Case "revid", "rev"
                FieldData.InValue = Rev
                _Formater.FormatValue(FieldData.InValue, FieldData, Field)
            Case "ishardware"
                Dim isHardware As Boolean = ElementDocInfo.IsHardwarePart
                FieldData.InValue = ElementDocInfo.IsHardwarePart.ToString
                Field.SourceType = ESourceType.BOOL.ToString
                _Formater.FormatValue(isHardware, FieldData, Field)
            Case Else
                _Logger.Warn("Unknown field in Element: " & Field.SourceNameString)
                FieldData.InValue = ""
                ' The default is written before throwing so that callers catching the exception
                ' still have a usable OutValue.
                FieldData.OutValue = Field.SourceDefault
                Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "Element", Field.SourceNameString))
        End Select
    End Sub

    ''' <summary>
    ''' Names are compared in lower case. "familyname" reads the occurrence's member name even when
    ''' the element is not a family member.
    ''' </summary>
    Private Sub GetElementFileValue(Field As TransferField, ByRef FieldData As TransferFieldData)
        Dim n As String = Field.SourceNameString.ToLower
        Select Case n
            Case "name"
                FieldData.InValue = Filename
                _Formater.FormatValue(FieldData.InValue, FieldData, Field)
            Case "fullname"
                FieldData.InValue = Fullname
                _Formater.FormatValue(FieldData.InValue, FieldData, Field)
            Case "namewithoutextension"
                FieldData.InValue = FileNameOnly
                _Formater.FormatValue(FieldData.InValue, FieldData, Field)
            Case "familyname"
                FieldData.InValue = ElementDocInfo.FamilyMember
                _Formater.FormatValue(FieldData.InValue, FieldData, Field)
            Case Else
                _Logger.Warn("Unknown field in FILE: " & Field.SourceNameString)
                FieldData.InValue = ""
                FieldData.OutValue = Field.SourceDefault
                Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "FILE", Field.SourceNameString))
        End Select
    End Sub

    ''' <summary>
    ''' The field name must match an EValidPropertyIDs member. CreationDate and Status retarget the
    ''' field's SourceType to DATE and INT before reading. An empty result is replaced by
    ''' SourceDefault. Any parse or read error becomes NotImplementedException. Without a document,
    ''' nothing is written.
    ''' </summary>
    Private Sub GetElementPropValue(Field As TransferField, ByRef FieldData As TransferFieldData)
        Dim sValue = ""
        If SEModelDoc IsNot Nothing Then
            Dim propID As EValidPropertyIDs
            Try
                propID = CInt([Enum].Parse(GetType(EValidPropertyIDs), Field.SourceNameString))
                If propID = EValidPropertyIDs.CreationDate Then
                    Field.SourceType = ESourceType.DATE.ToString
                ElseIf propID = EValidPropertyIDs.Status Then
                    Field.SourceType = ESourceType.INT.ToString
                End If
                FieldData.InValue = SEProperties.GetDocPropertyByID(SEModelDoc, propID, sValue)

                If String.IsNullOrEmpty(FieldData.InValue) Then FieldData.InValue = Field.SourceDefault
            Catch ex As Exception
                _Logger.Warn("Unknown field in PROP: " & Field.SourceNameString)
                FieldData.InValue = ""
                Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "PROP", Field.SourceNameString))
            End Try
            _Formater.FormatValue(FieldData.InValue, FieldData, Field)
        End If
    End Sub

    ''' <summary>
    ''' Runs once from the constructor after the model type is known; its exceptions reach the
    ''' constructor's message box.
    ''' </summary>
    Private Sub GetElementID(TrOptions As TransferOptions)
        Dim txtValue As TransferFieldData = Nothing
        txtValue = New TransferFieldData
        If TrOptions.IDFields.Count > 0 Then
            GetElementValue(TrOptions.IDFields(0), txtValue)
            ' The first ID field gives ID, and the optional second gives Rev. Line breaks are
            ' removed and the text is trimmed. Without any ID field the element cannot be
            ' identified, so this throws. A new TransferFieldData is used for the
            ' revision read.
            ID = Trim(txtValue.OutValue.Replace(vbCrLf, ""))
        Else
            Throw New NotImplementedException(GetLocalString("Parse.IdUndefined", "No ID value found", "", ""))
        End If
        If TrOptions.IDFields.Count > 1 Then
            txtValue = New TransferFieldData
            GetElementValue(TrOptions.IDFields(1), txtValue)
            Rev = Trim(txtValue.OutValue.Replace(vbCrLf, ""))
        Else
            Rev = ""
        End If
    End Sub

    ''' <summary>
    ''' The reader shares this element's formatter. When the property is missing, the default is
    ''' formatted instead of leaving FieldData empty; without a document, nothing is written.
    ''' </summary>
    Private Sub GetElementCustomPropValue(Field As TransferField, ByRef FieldData As TransferFieldData)
        If SEModelDoc IsNot Nothing Then
            Dim pReader As New CustomPropertyReader With {.Formater = _Formater}

            Dim found As Boolean = pReader.GetDocCustomProperty(SEModelDoc, Field, FieldData)
            If Not found Then
                _Logger.WarnFormat("Property {0} not defined in Custom properties", Field.SourceNameString)
                FieldData.InValue = Field.SourceDefault
                _Formater.FormatValue(FieldData.InValue, FieldData, Field)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both values are cleared first, so cases that find nothing return empty strings; the whole
    ''' reader does nothing further when there is no document.
    ''' </summary>
    Private Sub GetElementMaterialValue(Field As TransferField, ByRef FieldData As TransferFieldData)
        Dim materials As MatTable = Nothing
        FieldData.InValue = ""
        FieldData.OutValue = ""
        If _ModelDoc IsNot Nothing Then
            Dim n As String = Field.SourceNameString.ToLower
            Select Case n
                Case "name"
                    Dim matName As Object = Nothing
                    _ModelDoc.GetGlobalParameter(PartGlobalConstants.igPartMaterial, matName)
                    FieldData.InValue = matName.ToString()
                    _Formater.FormatValue(FieldData.InValue, FieldData, Field)
                ' Gage name is read only for sheet metal; for other types, or on a swallowed
                ' error, an empty name is formatted. The material table is released in Finally
                ' either way.
                Case "smplate"
                    Dim matName As String = "" '' Will give error if called with another type than sheet
                    If _ModelType = ESEModelType.Sheet Then
                        Try
                            materials = _ModelDoc.Parent.GetMaterialTable
                            materials.GetCurrentGageName(_ModelDoc, matName)
                            FieldData.InValue = matName
                        Catch ex As Exception
                        Finally
                            ToolBase.ReleaseCOM(materials)
                        End Try
                    End If
                    _Formater.FormatValue(matName, FieldData, Field)
                ' The gage thickness is scaled by 1000 before formatting, for example 0.0015
                ' becomes 1.5. Non-sheet documents or a non-Double result leave OutValue empty.
                Case "thickness"
                    If _ModelType = ESEModelType.Sheet Then
                        Dim thickness As Object = Nothing
                        _ModelDoc.GetGlobalParameter(SheetMetalGlobalConstants.igSheetMetalGageThickness, thickness)
                        If TypeOf thickness Is Double Then
                            _Formater.FormatValue(CDbl(thickness) * 1000.0#, FieldData, Field)
                        End If
                    End If
                ' OutValue starts as "?" or a non-blank SourceDefault. It is replaced only when
                ' physical properties are available (status above 0) and the mass is positive, so
                ' a zero mass keeps the placeholder.
                Case "mass"
                    FieldData.OutValue = "?"
                    If Not String.IsNullOrWhiteSpace(Field.SourceDefault) Then
                        FieldData.OutValue = Field.SourceDefault
                    End If
                    If PhysicalProperties.PartPhysicalStatus(_ModelDoc) > 0 Then
                        Dim mass As Double = PhysicalProperties.GetPartMass(_ModelDoc)
                        If mass > 0 Then
                            FieldData.InValue = mass.ToString
                            _Formater.FormatValue(mass, FieldData, Field)
                        End If
                    End If
                Case Else
                    _Logger.Warn("Unknown field in MAT: " & Field.SourceNameString)
                    FieldData.InValue = ""
                    FieldData.OutValue = Field.SourceDefault
                    Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "MAT", Field.SourceNameString))
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Assembly version of the MAT reader. Mass follows the same placeholder rule as for parts, but
    ''' availability is tested by AsmPhysicalStatus as a condition. Material-only names return
    ''' SourceDefault because assemblies have none.
    ''' </summary>
    Private Sub GetElementAsmPhysicalValue(Field As TransferField, ByRef FieldData As TransferFieldData)
        FieldData.InValue = ""
        FieldData.OutValue = ""
        Dim n As String = Field.SourceNameString.ToLower
        Select Case n
            Case "mass"
                FieldData.OutValue = "?"
                If Not String.IsNullOrWhiteSpace(Field.SourceDefault) Then
                    FieldData.OutValue = Field.SourceDefault
                End If
                If PhysicalProperties.AsmPhysicalStatus(_ModelDoc) Then
                    Dim mass As Double = PhysicalProperties.GetAsmMass(_ModelDoc)
                    If mass > 0 Then
                        FieldData.InValue = mass.ToString
                        _Formater.FormatValue(mass, FieldData, Field)
                    End If
                End If
            Case "name", "thickness", "smplate"
                FieldData.OutValue = Field.SourceDefault
            Case Else
                _Logger.Warn("Unknown field in MAT: " & Field.SourceNameString)
                FieldData.InValue = ""
                FieldData.OutValue = Field.SourceDefault
                Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "MAT", Field.SourceNameString))
        End Select
    End Sub
#End Region

#Region "Structure Value Readers"
    ''' <summary>
    ''' Merges one field over several bill-of-materials lines. String values are kept unique and
    ''' sorted, then joined by Delimiter. Doubles are summed. Booleans are combined starting from
    ''' the default. Both ValueType and DefaultValue route through DefaultValueAndType, so each
    ''' setter re-parses the default for the current type.
    ''' </summary>
    Class TransferFieldDataEx
        Dim _ValueType As String = "string"
        Dim _DefaultValue As String = ""
        Dim _UniqueValueList As New SortedList(Of String, String)
        ''' <summary>
        ''' Starts at 0, so a double result with no values added is "0".
        ''' </summary>
        Dim _Sum As Double? = 0
        Dim _DoubleDefault As Double = 0
        Dim _Logical As Boolean?
        Dim _LogicalDefault As Boolean = False

        Public Sub New()
            Delimiter = ","
        End Sub

        ''' <summary>
        ''' Accepts text only while the type is string. Duplicates are dropped and order comes from
        ''' the sorted list, so adding "B", "A", "B" yields "A,B".
        ''' </summary>
        Friend Sub AddValue(value As String)
            If Not ValueType.ToLower = "string" Then
                Throw New NotSupportedException("Only strings")
            Else
                If Not _UniqueValueList.ContainsKey(value) Then
                    _UniqueValueList.Add(value, value)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Starts from the parsed default. With default "true" the values are ANDed, so any False
        ''' gives False. Otherwise they are ORed, for example False, True, False gives True.
        ''' </summary>
        Friend Sub AddValue(value As Boolean)
            If Not _Logical.HasValue Then _Logical = CBool(DefaultValue)
            If DefaultValue.ToLower = "true" Then
                _Logical = If(value, _Logical, False)
            Else
                _Logical = If(value, True, _Logical)
            End If
        End Sub
        Friend Sub AddValue(value As Double)
            _Sum += value
        End Sub
        ''' <summary>
        ''' Clears collected values back to the parsed defaults; called before readers throw on
        ''' unknown names.
        ''' </summary>
        Friend Sub ResetValue()
            _UniqueValueList.Clear()
            _Logical = _LogicalDefault
            _Sum = _DoubleDefault
        End Sub
        Friend Property Delimiter As String
        Friend Property ValueType As String
            Get
                Return _ValueType
            End Get
            Set(value As String)
                ' Re-parses the stored default under the new type, for example a string default
                ' "abc" becomes "0" once the type is set to double.
                DefaultValueAndType(value, _DefaultValue)
            End Set
        End Property
        Friend Property DefaultValue As String
            Get
                Return _DefaultValue
            End Get
            Set(value As String)
                DefaultValueAndType(_ValueType, value)
            End Set
        End Property
        ''' <summary>
        ''' Builds the merged text. An empty string list yields the default. Doubles give the
        ''' running sum and booleans the combined flag. Any other type name yields an empty string.
        ''' </summary>
        Friend ReadOnly Property ResultValue As String
            Get
                Select Case ValueType.ToLower
                    Case "string"
                        Dim v As String = ""
                        Dim d As String = ""
                        If _UniqueValueList.Count > 0 Then
                            For Each item As String In _UniqueValueList.Values
                                v += d + item
                                d = Delimiter
                            Next
                        Else
                            v = _DefaultValue
                        End If
                        Return v
                    Case "double"
                        If _Sum.HasValue Then
                            Return _Sum.ToString
                        Else
                            Return _DoubleDefault
                        End If
                    Case "bool"
                        If _Logical.HasValue Then
                            Return _Logical.ToString
                        Else
                            Return _LogicalDefault
                        End If
                    Case Else
                        Return ""
                End Select
            End Get

        End Property

        ''' <summary>
        ''' Type names are matched in lower case. Unparsable defaults fall back to 0 or false. An
        ''' unknown type is stored as "String", and the default is kept as text.
        ''' </summary>
        Private Sub DefaultValueAndType(VType As String, DefaultV As String)
            Select Case VType.ToLower
                Case "string"
                    _ValueType = VType
                    If String.IsNullOrEmpty(DefaultV) Then
                        _DefaultValue = ""
                    Else
                        _DefaultValue = DefaultV
                    End If
                Case "double"
                    Dim d As Double = 0
                    _ValueType = VType
                    If Double.TryParse(DefaultV, d) Then
                        _DoubleDefault = d
                        _DefaultValue = _DoubleDefault.ToString
                    Else
                        _DoubleDefault = 0
                        _DefaultValue = "0"
                    End If
                Case "bool"
                    Dim b As Boolean = False
                    _ValueType = VType
                    If Boolean.TryParse(DefaultV, b) Then
                        _LogicalDefault = b
                        _DefaultValue = _LogicalDefault.ToString
                    Else
                        _LogicalDefault = False
                        _DefaultValue = "false"
                    End If
                Case Else
                    _ValueType = "String"
                    If String.IsNullOrEmpty(DefaultV) Then
                        _DefaultValue = ""
                    Else
                        _DefaultValue = DefaultV
                    End If
                    Exit Select
            End Select

        End Sub
    End Class

    ''' <summary>
    ''' Walks the node's unique children and feeds every child whose element has the same ID and
    ''' full name as SubTrElement into one accumulator. Children with equal IDs from different
    ''' occurrences therefore merge, for example quantities 2 and 3 give "5". The merged text is
    ''' written to OutValue.
    ''' </summary>
    Private Sub GetBomLineValueExpanded(
                                       AsmInfo As OccurrenceNodeInfo,
                                       SubTrElement As SETransferElement,
                                       SourceElement As ESourceBOM,
                                       Field As TransferField,
                                       TransElementDict As Dictionary(Of OccurrenceDocumentInfo, SETransferElement),
                                       FieldData As TransferFieldData,
                                       Filter As List(Of TransferField)
                                       )

        Dim MyFieldData As New TransferFieldDataEx
        MyFieldData.DefaultValue = Field.SourceDefault
        For Each Occ As OccurrenceNodeInfo In AsmInfo.UniqueChildren.Values
            '' Test for any element type in module....
            Dim trEl = TransElementDict(Occ.OccurrenceDocument)
            If trEl.ID = SubTrElement.ID AndAlso trEl.Fullname = SubTrElement.Fullname Then
                '' get value from files...
                Select Case SourceElement
                    Case ESourceBOM.BL
                        GetBomLineBomValue(Occ, Field, TransElementDict, MyFieldData)
                    Case ESourceBOM.BL_OCC
                        GetBomLineOccValue(Occ, Field, MyFieldData)
                    Case ESourceBOM.BL_USER
                        ' USER values come from ChildList entries sharing the unique child's Key,
                        ' so each individual occurrence's user values are merged, not just the
                        ' representative one.
                        Dim et = From c As OccurrenceNodeInfo In AsmInfo.ChildList Where c.Key = Occ.Key
                        For Each elem As OccurrenceNodeInfo In et
                            GetBomLineUserValue(elem, Field, MyFieldData)
                        Next
                    Case Else
                        _Logger.Warn("Unknown source element: " & Field.SourceElement)
                End Select

            End If
        Next
        FieldData.OutValue = MyFieldData.ResultValue
    End Sub

    ''' <summary>
    ''' "quantity" switches the accumulator to double and sums. Unit, ID and Rev stay string values,
    ''' formatted and deduplicated. "elementtype" adds a label only for recognized kinds, and a
    ''' non-weldment assembly adds none, so the default appears. "ishardware" merges as bool.
    ''' </summary>
    Private Sub GetBomLineBomValue(o As OccurrenceNodeInfo, Field As TransferField, TransElementDict As Dictionary(Of OccurrenceDocumentInfo, SETransferElement), MyFieldData As TransferFieldDataEx)
        Dim n As String = Field.SourceNameString.ToLower
        Select Case n
            Case "quantity"
                MyFieldData.ValueType = "double"
                MyFieldData.AddValue(o.QuantityValue)

            Case "unitofmeasure", "unit", "uom"
                MyFieldData.AddValue(_Formater.FormatValue(o.QuantityDescription.Trim, Field))

            Case "id", "elementid"
                Dim val As SETransferElement = TransElementDict(o.OccurrenceDocument)
                MyFieldData.AddValue(_Formater.FormatValue(val.ID, Field))

            Case "revid", "rev"
                Dim val As SETransferElement = TransElementDict(o.OccurrenceDocument)
                MyFieldData.AddValue(_Formater.FormatValue(val.Rev, Field))

            Case "elementtype"
                MyFieldData.ValueType = "string"
                MyFieldData.DefaultValue = Field.SourceDefault

                If o.OccurrenceDocument.IsAssembly Then
                    If o.OccurrenceDocument.IsWeldment Then
                        MyFieldData.AddValue("Weldment")
                    End If

                ElseIf o.OccurrenceDocument.IsPipeFittingElement Then
                    MyFieldData.AddValue("PipeFitting")

                ElseIf o.OccurrenceDocument.IsPipeSegmentElement Then
                    MyFieldData.AddValue("PipeElement")

                ElseIf o.OccurrenceDocument.IsStructuralFrameElement Then
                    MyFieldData.AddValue("FrameElement")

                ElseIf o.OccurrenceDocument.IsTubeElement Then
                    MyFieldData.AddValue("Tube")

                ElseIf o.OccurrenceDocument.IsStructureElement Then
                    MyFieldData.AddValue("OtherElement")
                End If

            Case "ishardware"
                MyFieldData.ValueType = "bool"
                MyFieldData.DefaultValue = Field.SourceDefault
                MyFieldData.AddValue(o.OccurrenceDocument.IsHardwarePart)

            Case Else
                _Logger.Warn("Unknown field in BL: " & Field.SourceNameString)
                ' Cleared before throwing so no partial merge is used; the exception reaches
                ' GetStructureValue's catch and OutValue is not written.
                MyFieldData.ResetValue()
                Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "BL", Field.SourceNameString))
        End Select

    End Sub

    ''' <summary>
    ''' Each occurrence flag merges as bool under the field's default, so with a false default one
    ''' True among several occurrences yields True.
    ''' </summary>
    Private Sub GetBomLineOccValue(o As OccurrenceNodeInfo, Field As TransferField, MyFieldData As TransferFieldDataEx)
        MyFieldData.ValueType = "bool"
        MyFieldData.DefaultValue = Field.SourceDefault
        Dim n As String = Field.SourceNameString.ToLower
        Select Case n
            Case "includeinbom"
                MyFieldData.AddValue(o.IncludeInBom)
            Case "showhigherlevel"
                MyFieldData.AddValue(o.ShowHigherLevel)
            Case "draftshowasreference"
                MyFieldData.AddValue(o.DraftShowAsReference)
            Case "draftshowinviews"
                MyFieldData.AddValue(o.DraftShowInViews)
            Case "includeinphysical"
                MyFieldData.AddValue(o.IncludeInPhysical)
            Case "includeininterference"
                MyFieldData.AddValue(o.IncludeInInterference)
            Case "isselectable"
                MyFieldData.AddValue(o.IsSelectable)
            Case Else
                _Logger.Warn("Unknown field in BL.OCC: " & Field.SourceNameString)
                MyFieldData.ResetValue()
                Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "BL.OCC", Field.SourceNameString))
        End Select
    End Sub

    ''' <summary>
    ''' The accumulator takes the field's own SourceType, so "double" sums and "bool" combines
    ''' values; an occurrence without the named user value adds nothing.
    ''' </summary>
    Private Sub GetBomLineUserValue(o As OccurrenceNodeInfo, Field As TransferField, MyFieldData As TransferFieldDataEx)
        MyFieldData.ValueType = Field.SourceType
        If o.UserOccValues.ContainsKey(Field.SourceNameString) Then
            ' The text is added as the field's type, since only STRING takes text values.
            Select Case MyFieldData.ValueType.ToLower
                ' Val reads only the leading number, for example "12.5 kg" gives 12.5, and text
                ' without a leading number gives 0.
                Case "double" : MyFieldData.AddValue(CDbl(Val(o.UserOccValues(Field.SourceNameString))))
                Case "bool" : MyFieldData.AddValue(CBool(o.UserOccValues(Field.SourceNameString)))
                Case Else : MyFieldData.AddValue(o.UserOccValues(Field.SourceNameString))
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Reads ID or Rev of the element for the given node; GetStructureValue passes the parent
    ''' assembly node here for PARENT fields.
    ''' </summary>
    Private Sub GetNodeInfoValue(
        NodeInfo As OccurrenceNodeInfo,
        Field As TransferField,
        TransElementDict As Dictionary(Of OccurrenceDocumentInfo, SETransferElement),
        ByRef FieldData As TransferFieldData)
        Dim NodeTranselement = TransElementDict(NodeInfo.OccurrenceDocument)
        Dim n As String = Field.SourceNameString.ToLower
        Select Case n
            '' Parent info
            Case "id", "elementid"
                FieldData.InValue = NodeTranselement.ID
                _Formater.FormatValue(FieldData.InValue, FieldData, Field)
            Case "revid", "rev"
                FieldData.InValue = NodeTranselement.Rev
                _Formater.FormatValue(FieldData.InValue, FieldData, Field)
            Case Else
                _Logger.Warn("Unknown field in Element: " & Field.SourceNameString)

                '' This is a test to control that no value is unexpectedly forked over
                '' to next check set
                FieldData.InValue = ""
                ' Both values are emptied before throwing, so nothing from an earlier field
                ' remains in FieldData.
                FieldData.OutValue = ""
                Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "Element", Field.SourceNameString))
        End Select
    End Sub

#End Region

End Class

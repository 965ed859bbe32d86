Imports VALRETIA.Framework.Interfaces
Imports Tool = VALRETIA.SETool.ExpERP.VALRETIATool

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Hand-written stand-in files: Top.asm with a sub-assembly, parts with custom properties and
''' materials, a sheet metal part, a part to be bought, a hardware part and a draft of the assembly.
''' </summary>
Friend Class ErpSample
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets its own temp folder, removed as a whole in Dispose; models, export target
    ''' and preferences each get a subfolder of it.
    ''' </summary>
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "erptest_" & Guid.NewGuid.ToString("N"))
    Public ReadOnly Models As String
    Public ReadOnly Target As String
    Public ReadOnly Prefs As String

    Public Sub New()
        Models = Path.Combine(Root, "models")
        Target = Path.Combine(Root, "target")
        Prefs = Path.Combine(Root, "prefs")
        Directory.CreateDirectory(Models)
        Directory.CreateDirectory(Target)
        Directory.CreateDirectory(Prefs)
        ' Part1 occurs twice under Top: as Part1.par:1 with quantity 2 and Length 2.5, and as
        ' Part1.par:2 with quantity 1 and Length 1.5. The BOM therefore has to merge them
        ' (quantity 3). Top also carries a Mass of 12.5 and a global assembly property Length.
        Doc("Top.asm", "AssemblyDocument", "E-100", "A", "Top assembly", " Mass=""12.5""", "",
            Occ("Part1.par", 2, , "2.5") & Occ("Sub.asm", 1) & Occ("Sheet.psm", 1) & Occ("Buy.par", 1) & Occ("Part1.par", 1, "Part1.par:2", "1.5") &
            "<AssemblyProperties><AssemblyProperty><Item Name=""Name"" Value=""Length"" /><Item Name=""PropertyBehavior"" Value=""Global"" /></AssemblyProperty></AssemblyProperties>")
        ' Sub carries the custom property Phantom, which the children exclusion pattern matches,
        ' and holds Part1 again plus four Bolts.
        Doc("Sub.asm", "AssemblyDocument", "E-200", "A", "Sub assembly", "", Custom("Phantom", "yes"), Occ("Part1.par", 1) & Occ("Bolt.par", 4))
        Doc("Part1.par", "PartDocument", "E-001", "B", "Part one", " Mass=""1.25""",
            Custom("Weight", "1.5", "double") & Custom("Color", "red") & Glob("igPartMaterial", "Steel"), "")
        ' Glob closes the Custom set and opens GlobalParameters, so the following Custom call
        ' lands there too. The literal then opens MechanicalModeling for the gage, and Doc's
        ' closing tag ends that last set.
        Doc("Sheet.psm", "SheetMetalDocument", "E-002", "A", "Cover sheet", " Mass=""0.8""",
            Glob("igSheetMetalGageThickness", "0.002", "double") & Custom("igPartMaterial", "Steel") & "</PropertySet><PropertySet Name=""MechanicalModeling""><Property Name=""Sheet Metal Gage"" Value=""Steel 2mm"" />", "")
        ' The custom property Make="buy" is what the element exclusion pattern matches.
        Doc("Buy.par", "PartDocument", "E-003", "A", "Bought part", "", Custom("Make", "buy") & Glob("igPartMaterial", "Brass"), "")
        ' The revision is empty, so this part's node line has an empty Rev field ("Bolt;;Bolt
        ' M8").
        Doc("Bolt.par", "PartDocument", "N-912", "", "Bolt M8", " HardwareFile=""true""", Glob("igPartMaterial", "8.8"), "")
        IO.File.WriteAllText(Path.Combine(Models, "Top.dft"), "<DraftDocument><ModelLinks><ModelLink FileName=""Top.asm"" /></ModelLinks>" &
            "<Section Type=""igWorkingSection""><Sheet Name=""Sheet1""><DrawingView Name=""Front"" ModelLink=""1"" /></Sheet></Section></DraftDocument>")
    End Sub

    ''' <summary>An occurrence, with an occurrence property Length when one is given.</summary>
    Private Shared Function Occ(file As String, qty As Integer, Optional name As String = Nothing, Optional length As String = Nothing) As String
        ' Without an explicit name the occurrence is named file & ":1". The CustomProperty child
        ' that gives the occurrence its Length is written only when a length is passed.
        Return String.Format("<Occurrence Name=""{0}"" OccurrenceFileName=""{1}"" Quantity=""{2}"">{3}</Occurrence>", If(name, file & ":1"), file, qty,
                             If(length Is Nothing, "", "<CustomProperty Name=""Length"" Value=""" & length & """ />"))
    End Function

    Private Shared Function Custom(name As String, value As String, Optional type As String = "string") As String
        Return String.Format("<Property Name=""{0}"" Value=""{1}"" Type=""{2}"" />", name, value, type)
    End Function

    ''' <summary>Global parameters (material, gage thickness) are kept under the constant's name.</summary>
    Private Shared Function Glob(name As String, value As String, Optional type As String = "string") As String
        ' The result starts with a closing tag, so it only fits inside Doc's customProps, where a
        ' PropertySet is open. Everything after it belongs to GlobalParameters until another set
        ' starts.
        Return "</PropertySet><PropertySet Name=""GlobalParameters"">" & Custom(name, value, type)
    End Function

    ''' <summary>
    ''' Title goes to SummaryInformation, and number and revision go to ProjectInformation. Then
    ''' comes the Custom set, which customProps may close and follow with further sets. Occurrences
    ''' come after all property sets.
    ''' </summary>
    Private Sub Doc(file As String, root As String, number As String, rev As String, title As String, rootAttrs As String, customProps As String, occs As String)
        Dim xml As String = "<" & root & rootAttrs & "><PropertySets>" &
            "<PropertySet Name=""SummaryInformation""><Property Name=""Title"" Value=""" & title & """ /></PropertySet>" &
            "<PropertySet Name=""ProjectInformation""><Property Name=""Document Number"" Value=""" & number & """ /><Property Name=""Revision"" Value=""" & rev & """ /></PropertySet>" &
            "<PropertySet Name=""Custom"">" & customProps & "</PropertySet></PropertySets>" & occs & "</" & root & ">"
        IO.File.WriteAllText(Path.Combine(Models, file), xml)
    End Sub

    Public Function PathOf(file As String) As String
        Return Path.Combine(Models, file)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(Root, True)
        Catch ex As Exception
        End Try
    End Sub
End Class

''' <summary>
''' The export's jobs on the stand-in files. Every test starts the tool as the add-in would
''' (VALRETIATool.InitializeToolEx with the application, SE version 225, and the preferences folder).
''' </summary>
Public Class ExpERPTests
    Implements IDisposable

    ''' <summary>
    ''' Fields initialize before the constructor body, so the sample files exist before the tool
    ''' starts. _App is left to the constructor so that it is created only after SE_STANDIN_VERSION
    ''' is set.
    ''' </summary>
    Private ReadOnly _Data As New ErpSample
    Private ReadOnly _App As SEStandIn.Application
    Private ReadOnly _Tool As New Tool
    ''' <summary>
    ''' The watcher's timer runs from construction to Dispose, closing each MsgBox the tool shows
    ''' and keeping its text; TheCommandExportsEachKindOfTopDocument expects that list to stay
    ''' empty.
    ''' </summary>
    Private ReadOnly _Boxes As New MessageBoxWatcher

    Public Sub New()
        ' This is set before the application is created. AnotherSolidEdgeVersionLocksTheCommands
        ' sets a different value to make initialization fail, and Dispose clears it.
        Environment.SetEnvironmentVariable("SE_STANDIN_VERSION", "225")
        _App = New SEStandIn.Application
        ' The preferences file has to exist before InitializeToolEx is given the preferences
        ' folder.
        WritePrefs(False, ITransferOutputOptions.EOutputMode.SeparateNodesAndBOM)
        SolidEdgeHostInfo.UseToolAssemblyAsApplication(GetType(Tool))
        Assert.True(_Tool.InitializeToolEx("en-US", CObj(_App), _Data.Prefs))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The tool is terminated before the watcher stops and before the folder with its
        ' preferences and output is deleted.
        _Tool.TerminateTool()
        _Boxes.Dispose()
        _Data.Dispose()
        Environment.SetEnvironmentVariable("SE_STANDIN_VERSION", Nothing)
    End Sub

    ''' <summary>
    ''' The source type defaults to STRING and the target format to empty, so most fields are plain
    ''' texts.
    ''' </summary>
    Private Shared Function F(element As String, name As String, title As String, Optional type As String = "STRING", Optional fmt As String = "") As TransferFieldSetting
        Return New TransferFieldSetting With {.SourceElement = element, .SourceName = name, .SourceType = type, .Name = title, .TargetFormat = fmt}
    End Function

    ''' <summary>The global preferences file: node fields ID;Rev;Title, BOM fields Parent;Child;Qty.</summary>
    Private Sub WritePrefs(deleteExisting As Boolean, mode As ITransferOutputOptions.EOutputMode)
        ' In the file patterns {0} becomes the top element's ID and {1} its revision: for Top.asm
        ' (ID from the file name, Rev A), "Nodes_{0}_{1}.erp" gives Nodes_Top_A.erp.
        ' DeleteExistingFiles comes from the argument, so a test can rewrite this file to change
        ' it.
        Dim xml As String =
            "<ExpERP><OutputOptions><TargetPath>" & _Data.Target & "</TargetPath><OutputGeneralMode>" & mode.ToString & "</OutputGeneralMode>" &
            "<NodeFilePattern>Nodes_{0}_{1}.erp</NodeFilePattern><BomFilePattern>Bom_{0}_{1}.erp</BomFilePattern>" &
            "<DeleteExistingFiles>" & deleteExisting.ToString & "</DeleteExistingFiles><ShowReadyMessage>False</ShowReadyMessage></OutputOptions>" &
            "<TransferOptions><ElementFields><ArrayOfTransferField>" & FieldXml("NODE", "id", "ID") & FieldXml("NODE", "rev", "Rev") & FieldXml("PROP", "Title", "Title") &
            "</ArrayOfTransferField></ElementFields><StructureFields><ArrayOfTransferField>" & FieldXml("PARENT", "id", "Parent") & FieldXml("BL", "id", "Child") &
            FieldXml("BL", "quantity", "Qty") & "</ArrayOfTransferField></StructureFields><IDFields><ArrayOfTransferField>" &
            FieldXml("FILE", "namewithoutextension", "ID") & FieldXml("PROP", "Revision", "Rev") & "</ArrayOfTransferField></IDFields></TransferOptions></ExpERP>"
        IO.File.WriteAllText(Path.Combine(_Data.Prefs, "ExpERP.xml"), xml)
    End Sub

    Private Shared Function FieldXml(element As String, name As String, title As String) As String
        Return "<TransferField><SourceElement>" & element & "</SourceElement><SourceName>" & name & "</SourceName><SourceType>STRING</SourceType><Name>" & title & "</Name></TransferField>"
    End Function

    ''' <summary>Reads the top document as the command does and runs the transfer.</summary>
    Private Function Export(topFile As String, transfer As TransferOptions, output As OutputOptions, ByRef parser As SEModelParser) As Boolean
        Dim doc = _App.Documents.Open(_Data.PathOf(topFile))
        Dim fmt As New ValueFormater
        ' Locals is assigned through the type and must be in place before the parser is built. An
        ' empty ErrText after construction shows the field configuration was accepted.
        SEModelParser.Locals = Tool.MyNls
        parser = New SEModelParser(transfer, output, fmt)
        Assert.Equal("", parser.ErrText)
        ' The shared flag is set for every export; the family test also sets it before building an
        ' OccurrenceDocumentInfo.
        OccurrenceDocumentInfo.CollectSEOccDocuments = True
        Dim info As OccurrenceDocumentInfo
        ' The constructor overload is picked by the document's type. Any top that is neither an
        ' assembly nor sheet metal is taken as a part, so drafts are exported only through
        ' StartCommand.
        If TypeOf doc Is SolidEdgeAssembly_VALRETIA.AssemblyDocument Then
            info = New OccurrenceDocumentInfo(CType(doc, SolidEdgeAssembly_VALRETIA.AssemblyDocument))
        ElseIf TypeOf doc Is SolidEdgePart_VALRETIA.SheetMetalDocument Then
            info = New OccurrenceDocumentInfo(CType(doc, SolidEdgePart_VALRETIA.SheetMetalDocument))
        Else
            info = New OccurrenceDocumentInfo(CType(doc, SolidEdgePart_VALRETIA.PartDocument))
        End If
        ' The top element is built with the parser's own TConfig, not with the transfer object
        ' passed in.
        parser.TopElement = New SETransferElement(info, parser.TConfig, fmt)
        ' DoTransfer's Boolean is the helper's success flag. The formatter takes DoNodeOutput from
        ' the same options that drive the export.
        Return New TransferHandler().DoTransfer(parser, output, New OutputFormatter(False, output.DoNodeOutput))
    End Function

    ''' <summary>
    ''' The actions run in the given order on one object, so a later one overrides an earlier one.
    ''' With no actions the result carries only the target path and the two default patterns.
    ''' </summary>
    Private Function Output(ParamArray setup() As Action(Of OutputOptions)) As OutputOptions
        Dim o As New OutputOptions With {.TargetPath = _Data.Target, .NodeFilePattern = "Nodes_{0}_{1}.erp", .BomFilePattern = "Bom_{0}_{1}.erp"}
        For Each s In setup
            s(o)
        Next
        Return o
    End Function

    Private Function Lines(file As String) As String()
        Return IO.File.ReadAllLines(Path.Combine(_Data.Target, file))
    End Function

    <Fact>
    Public Sub TheExportOfAnAssemblyWritesNodesAndBomLineByLine()
        Dim t As New TransferOptions
        t.IDFields.AddRange({F("FILE", "namewithoutextension", "ID"), F("PROP", "Revision", "Rev")})
        t.ElementFields.AddRange({F("NODE", "id", "ID"), F("NODE", "rev", "Rev"), F("PROP", "Title", "Title")})
        t.StructureFields.AddRange({F("PARENT", "id", "Parent"), F("BL", "id", "Child"), F("BL", "quantity", "Qty", "DOUBLE")})
        Dim parser As SEModelParser = Nothing

        Assert.True(Export("Top.asm", t, Output(), parser))

        ' Each element gets one node line, in the order first met depth-first. Bolt follows Sub
        ' because it is first reached inside Sub, and Part1 is written once although it occurs
        ' three times.
        Assert.Equal({"ID;Rev;Title", "Top;A;Top assembly", "Part1;B;Part one", "Sub;A;Sub assembly", "Bolt;;Bolt M8", "Sheet;A;Cover sheet", "Buy;A;Bought part"},
                     Lines("Nodes_Top_A.erp"))
        ' Part1's two occurrences under Top merge into one line (2 + 1 = 3). Lines follow parent
        ' by parent, with Top's before Sub's.
        Assert.Equal({"Parent;Child;Qty", "Top;Part1;3", "Top;Sub;1", "Top;Sheet;1", "Top;Buy;1", "Sub;Part1;1", "Sub;Bolt;4"},
                     Lines("Bom_Top_A.erp"))
        Assert.Equal(2, parser.UniqueAsmElementList.Count)
        Assert.False(IO.File.Exists(Path.Combine(_Data.Target, "Nodes_Top_A.erp.temp")))
    End Sub

    <Fact>
    Public Sub EveryFieldSourceGivesItsValue()
        Dim t As New TransferOptions
        t.IDFields.AddRange({F("FILE", "namewithoutextension", "ID"), F("PROP", "Revision", "Rev")})
        ' Worked formats: Weight 1.5 with "0.00" gives 1.50, and Mass 1.25 with "0.000" gives
        ' 1.250. The text in parentheses after a custom property name is its default, so
        ' Missing(none) yields "none".
        t.ElementFields.AddRange({F("NODE", "id", "ID"), F("FILE", "name", "File"), F("PROP", "DocumentNumber", "Number"), F("CPROP", "Weight", "Weight", "DOUBLE", "0.00"),
                                  F("CPROP", "Missing(none)", "Missing"), F("MAT", "name", "Material"), F("MAT", "mass", "Mass", "DOUBLE", "0.000"), F("CONSTANT", "", "Const", , "X1")})
        t.StructureFields.AddRange({F("PARENT", "rev", "ParentRev"), F("BL", "id", "Child"), F("BL.OCC", "includeinbom", "InBom"), F("BL.CPROP", "Color(-)", "Color"),
                                    F("PARENT.PROP", "Title", "ParentTitle"), F("CONST", "", "Kind", , "BOM")})
        Dim parser As SEModelParser = Nothing
        Assert.True(Export("Top.asm", t, Output(), parser), parser.ErrText)

        Assert.Equal("ID;File;Number;Weight;Missing;Material;Mass;Const", Lines("Nodes_Top_A.erp")(0))
        Assert.Contains("Part1;Part1.par;E-001;1.50;none;Steel;1.250;X1", Lines("Nodes_Top_A.erp"))
        ' a missing custom property gives its default; an assembly has no material name
        Assert.Contains("Top;Top.asm;E-100;0.00;none;;12.500;X1", Lines("Nodes_Top_A.erp"))
        Assert.Contains("A;Part1;True;red;Top assembly;BOM", Lines("Bom_Top_A.erp"))
        ' Bolt has no Color property, so Color(-) gives its default "-". PARENT.PROP reads the
        ' title of the assembly that holds the line.
        Assert.Contains("A;Bolt;True;-;Sub assembly;BOM", Lines("Bom_Top_A.erp"))
        ' the shared configuration keeps its source types (the readers work on copies)
        Assert.Equal("STRING", t.ElementFields(0).SourceType)
    End Sub

    <Fact>
    Public Sub OccurrenceUserValuesAreCombinedAsTheirType()
        Dim t As New TransferOptions
        t.IDFields.Add(F("FILE", "namewithoutextension", "ID"))
        t.ElementFields.Add(F("NODE", "id", "ID"))
        t.StructureFields.AddRange({F("BL", "id", "Child"), F("BL.USER", "Length", "Length", "DOUBLE"), F("BL.USER", "Length", "Lengths")})
        Dim parser As SEModelParser = Nothing

        ' The file name ends in "_" because no Rev field is among the ID fields, so {1} is empty.
        ' Sheet has no Length, giving 0 as a number and an empty text.
        Assert.True(Export("Top.asm", t, Output(), parser), parser.ErrText)

        ' the two occurrences of Part1 below Top: 2.5 + 1.5 as a number, the texts joined
        Assert.Contains("Part1;4;1.5,2.5", Lines("Bom_Top_.erp"))
        Assert.Contains("Sheet;0;", Lines("Bom_Top_.erp"))
    End Sub

    <Fact>
    Public Sub ExclusionPatternsDropElementsAndChildrenAndAreCounted()
        Dim t As New TransferOptions
        t.IDFields.Add(F("FILE", "namewithoutextension", "ID"))
        t.ElementFields.Add(F("NODE", "id", "ID"))
        t.StructureFields.AddRange({F("PARENT", "id", "Parent"), F("BL", "id", "Child")})
        Dim parser As SEModelParser = Nothing
        ' Buy matches Make="buy" and is dropped as an element. Sub matches Phantom=* and stays,
        ' but its children are dropped: Bolt vanishes entirely, while Part1 stays through Top. One
        ' entry each lands in SkippedElements and SkippedStructures.
        Dim o As OutputOptions = Output(Sub(x) x.ExcludePatternsForElements.Add("Make=""buy"""), Sub(x) x.ExcludePatternsForChildren.Add("Phantom=*"))

        Assert.True(Export("Top.asm", t, o, parser))

        Assert.Equal({"ID", "Top", "Part1", "Sub", "Sheet"}, Lines("Nodes_Top_.erp"))
        Assert.Equal({"Parent;Child", "Top;Part1", "Top;Sub", "Top;Sheet"}, Lines("Bom_Top_.erp"))
        Assert.Single(parser.SkippedElements)
        Assert.Single(parser.SkippedStructures)
    End Sub

    <Fact>
    Public Sub OutputFileNamesFollowThePatternsAndOneFieldPerLine()
        Dim t As New TransferOptions
        t.IDFields.AddRange({F("FILE", "namewithoutextension", "ID"), F("PROP", "Revision", "Rev")})
        t.ElementFields.AddRange({F("NODE", "id", "ID"), F("PROP", "Title", "Title")})
        t.StructureFields.AddRange({F("BL", "id", "Child"), F("BL", "quantity", "Qty")})
        Dim parser As SEModelParser = Nothing
        ' {2} is the element's own ID, giving one node file per element (N_Top_<ID>.art) and one
        ' BOM file per assembly level (B_Top.list, B_Sub.list). With one field per line, node
        ' fields are written as Title=Value with no header. The BOM file keeps its "Child;Qty"
        ' title line and then writes "Title: Value" with the configured separator.
        Dim o As OutputOptions = Output(Sub(x) x.OutputNodesMode = ITransferOutputOptions.EOutputNodeMode.SeparateEachElement,
                                        Sub(x) x.OutputBomMode = ITransferOutputOptions.EOutputBomMode.SeparateEachBomLevel,
                                        Sub(x) x.NodeFilePattern = "N_{0}_{2}.art", Sub(x) x.BomFilePattern = "B_{2}.list",
                                        Sub(x) x.OneFieldPerLine = True, Sub(x) x.EnableFieldTitles = True, Sub(x) x.EnableNodeHeader = False,
                                        Sub(x) x.OneBomFieldPerLine = True, Sub(x) x.EnableBomTitles = True, Sub(x) x.BomTitleSeparator = ": ")

        Assert.True(Export("Top.asm", t, o, parser))

        Assert.Equal({"B_Sub.list", "B_Top.list", "N_Top_Bolt.art", "N_Top_Buy.art", "N_Top_Part1.art", "N_Top_Sheet.art", "N_Top_Sub.art", "N_Top_Top.art"},
                     Directory.GetFiles(_Data.Target).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray)
        Assert.Equal({"ID=Part1", "Title=Part one"}, Lines("N_Top_Part1.art"))
        Assert.Equal({"Child;Qty", "Child: Part1", "Qty: 1", "Child: Bolt", "Qty: 4"}, Lines("B_Sub.list"))
        ' the node/BOM modes used for one export are not written back into the preferences
        Dim one As OutputOptions = Output(Sub(x) x.OutputGeneralMode = ITransferOutputOptions.EOutputMode.NodesAndBOMInOneFile,
                                          Sub(x) x.OutputNodesMode = ITransferOutputOptions.EOutputNodeMode.SeparateEachElement,
                                          Sub(x) x.NodeFilePattern = "All_{0}_{1}.txt")
        ' The second export writes nodes and BOM into one file, divided by [NODES] and [BOM], and
        ' reuses the parser variable.
        Assert.True(Export("Top.asm", t, one, parser))
        Assert.Equal(ITransferOutputOptions.EOutputNodeMode.SeparateEachElement, one.OutputNodesMode)
        Assert.Equal("[NODES]", Lines("All_Top_A.txt")(0))
        Assert.Contains("[BOM]", Lines("All_Top_A.txt"))
    End Sub

    <Fact>
    Public Sub NodeAndBomPatternsThatDifferOnlyInTheExtensionGetTheirOwnFiles()
        Dim t As New TransferOptions
        t.IDFields.AddRange({F("FILE", "namewithoutextension", "ID"), F("PROP", "Revision", "Rev")})
        t.ElementFields.Add(F("NODE", "id", "ID"))
        t.StructureFields.AddRange({F("PARENT", "id", "Parent"), F("BL", "id", "Child")})
        Dim parser As SEModelParser = Nothing

        ' Both patterns expand to Exp_Top_A with different extensions, and the node lines and BOM
        ' lines must each land in their own file.
        Assert.True(Export("Top.asm", t, Output(Sub(x) x.NodeFilePattern = "Exp_{0}_{1}.art", Sub(x) x.BomFilePattern = "Exp_{0}_{1}.list"), parser))

        Assert.Equal({"ID", "Top", "Part1", "Sub", "Bolt", "Sheet", "Buy"}, Lines("Exp_Top_A.art"))
        Assert.Equal({"Parent;Child", "Top;Part1", "Top;Sub", "Top;Sheet", "Top;Buy", "Sub;Part1", "Sub;Bolt"}, Lines("Exp_Top_A.list"))
    End Sub

    <Fact>
    Public Sub TheCommandExportsEachKindOfTopDocument()
        ' StartCommand exports with the preferences written by WritePrefs, whatever the top
        ' document is: assembly, part, sheet metal or draft.
        For Each file As String In {"Top.asm", "Part1.par", "Sheet.psm", "Top.dft"}
            Dim doc As Object = _App.Documents.Open(_Data.PathOf(file))
            _Tool.StartCommand(0, doc)
        Next
        Assert.Empty(_Boxes.Messages)
        Dim names = Directory.GetFiles(_Data.Target).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray
        ' the draft exports its model, Top.asm, again: its files exist already and are kept
        Assert.Equal({"Bom_Part1_B.erp", "Bom_Sheet_A.erp", "Bom_Top_A.erp", "Nodes_Part1_B.erp", "Nodes_Sheet_A.erp", "Nodes_Top_A.erp"}, names)
        Assert.Equal({"ID;Rev;Title", "Sheet;A;Cover sheet"}, Lines("Nodes_Sheet_A.erp"))
        ' A part has no structure, so its BOM file holds only the title line; Part1's revision B
        ' names its files.
        Assert.Equal({"Parent;Child;Qty"}, Lines("Bom_Part1_B.erp"))
    End Sub

    <Fact>
    Public Sub AnExistingTargetFileIsKeptUnlessDeleteExistingFiles()
        ' DeleteExistingFiles is False in the constructor's preferences, so the file written here
        ' survives the first command unchanged.
        IO.File.WriteAllText(Path.Combine(_Data.Target, "Nodes_Top_A.erp"), "old")
        Dim doc As Object = _App.Documents.Open(_Data.PathOf("Top.asm"))
        _Tool.StartCommand(0, doc)
        Assert.Equal({"old"}, Lines("Nodes_Top_A.erp"))

        WritePrefs(True, ITransferOutputOptions.EOutputMode.SeparateNodesAndBOM)
        ' The tool read its preferences at initialization. RereadGlobal picks up the rewritten
        ' file with DeleteExistingFiles True, so the second command replaces the file.
        Tool.MyOptions.RereadGlobal()
        _Tool.StartCommand(0, doc)
        Assert.Equal("ID;Rev;Title", Lines("Nodes_Top_A.erp")(0))
    End Sub

    <Fact>
    Public Sub AnAssemblyFamilyOrAnUndefinedTopIsRefused()
        OccurrenceDocumentInfo.CollectSEOccDocuments = True
        Dim family As String = _Data.PathOf("Family.asm")
        ' The document sets IsFileFamilyByDocument and has no property sets. The element built
        ' from it is typed AssemblyFamily, while a Nothing document gives Undefined.
        IO.File.WriteAllText(family, "<AssemblyDocument IsFileFamilyByDocument=""true"" DisplayName=""Family.asm!Long""><Occurrence Name=""Bolt.par:1"" OccurrenceFileName=""Bolt.par"" /></AssemblyDocument>")
        Dim asm = CType(_App.Documents.Open(family), SolidEdgeAssembly_VALRETIA.AssemblyDocument)
        Dim el As New SETransferElement(New OccurrenceDocumentInfo(asm), Tool.MyOptions.PrefsTransfer, New ValueFormater)
        Assert.Equal(SETransferElement.ESEModelType.AssemblyFamily, el.ModelType)
        Assert.Equal(SETransferElement.ESEModelType.Undefined, New SETransferElement(Nothing, Tool.MyOptions.PrefsTransfer, New ValueFormater).ModelType)
    End Sub

    <Fact>
    Public Sub TheCommandIsEnabledPerDocumentType()
        ' With node output off, a part gives command state 0, while the assembly and the draft
        ' give 1. Turning node output on makes parts and sheet metal 1 as well.
        Tool.MyOptions.PrefsOutput.DoNodeOutput = False
        Dim state = Function(file As String)
                        _App.Documents.Open(_Data.PathOf(file))
                        Return _Tool.GetUpdatedUICommand(0)
                    End Function
        Assert.Equal(1, state("Top.asm"))
        Assert.Equal(0, state("Part1.par"))
        Assert.Equal(1, state("Top.dft"))
        Tool.MyOptions.PrefsOutput.DoNodeOutput = True
        Assert.Equal(1, state("Part1.par"))
        Assert.Equal(1, state("Sheet.psm"))
    End Sub

    <Fact>
    Public Sub AnotherSolidEdgeVersionLocksTheCommands()
        Environment.SetEnvironmentVariable("SE_STANDIN_VERSION", "226")
        Dim other As New Tool
        ' With the other version value, InitializeToolEx returns False and the command state stays
        ' 0. This second tool runs on a fresh Application created after the new value is set.
        Assert.False(other.InitializeToolEx("en-US", CObj(New SEStandIn.Application), _Data.Prefs))
        Assert.Equal(0, other.GetUpdatedUICommand(0))
    End Sub

End Class

Imports SEStandIn
Imports Tool = VALRETIA.SETool.DrawingFinder.VALRETIATool

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Hand-written stand-in files: an assembly Top.asm in folder A with a sub-assembly Sub1 (A) and Sub2 (B)
''' and parts in A and B; drafts of some models, Bolt's draft older than its model.
''' </summary>
Friend Class SampleData
    Implements IDisposable

    ''' <summary>
    ''' Each SampleData gets its own temp folder, named with a Guid in "N" format (32 hex digits, no
    ''' hyphens), so tests never share or inherit files; Dispose removes the whole tree.
    ''' </summary>
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "dftest_" & Guid.NewGuid.ToString("N"))
    Public ReadOnly DirA As String
    Public ReadOnly DirB As String
    Public ReadOnly PrefsDir As String
    ''' <summary>
    ''' Every file's last-write time is set relative to this fixed moment, not the wall clock, so a
    ''' drawing's age against its model is an exact number of seconds; Bolt.dft, for example, ends
    ''' up 3600 s before Bolt.par.
    ''' </summary>
    Public ReadOnly ModelTime As Date = New Date(2024, 5, 1, 12, 0, 0)

    Public Sub New()
        DirA = Path.Combine(Root, "A")
        DirB = Path.Combine(Root, "B")
        PrefsDir = Path.Combine(Root, "Prefs")
        Directory.CreateDirectory(DirA)
        Directory.CreateDirectory(DirB)
        Directory.CreateDirectory(PrefsDir)
        ' Folder B is reached from A through relative paths. Plate and Bolt occur both directly in
        ' Top and inside Sub1, so a reader that lists each model once has to merge those repeats.
        Asm(DirA, "Top.asm", "T-100", Occ("Plate.par"), Occ("Sub1.asm"), Occ("..\B\Sub2.asm"), Occ("..\B\Bolt.par", 4))
        Asm(DirA, "Sub1.asm", "S1-100", Occ("Plate.par"), Occ("..\B\Bolt.par"))
        Asm(DirB, "Sub2.asm", "S2-100", Occ("Washer.par"), Occ("Cover.psm"))
        Part(DirA, "Plate.par", "PartDocument", "P-1")
        Part(DirB, "Bolt.par", "PartDocument", "B-1")
        Part(DirB, "Washer.par", "PartDocument", "W-1")
        Part(DirB, "Cover.psm", "SheetMetalDocument", "C-1")
        ' A draft names its model by file name only; the offset is in seconds from ModelTime, 0
        ' giving the model's own timestamp and a negative value an older file.
        Draft(DirA, "Top.dft", "Top.asm", 0)
        Draft(DirA, "Plate.dft", "Plate.par", 0)
        Draft(DirA, "Plate-detail.dft", "Plate.par", -10)   ' exactly at the 10 s threshold: still up to date
        Draft(DirB, "Bolt.dft", "Bolt.par", -3600)          ' older than its model: out of date
        Draft(DirB, "Sub2.dft", "Sub2.asm", 0)
        ' Everything under A is classified "Own part" and everything under B "Purchased"; the type
        ' filter test expects exactly these two class names. The folder paths go into the XML as
        ' plain text.
        File.WriteAllText(Path.Combine(PrefsDir, "DftMgr.xml"),
            "<DftMgr><ToolGlobalOptions><FilterDirectories><ArrayOfClassifiedDirectory>" &
            "<ClassifiedDirectory><DirectoryPath>" & DirA & "</DirectoryPath><ClassName>Own part</ClassName></ClassifiedDirectory>" &
            "<ClassifiedDirectory><DirectoryPath>" & DirB & "</DirectoryPath><ClassName>Purchased</ClassName></ClassifiedDirectory>" &
            "</ArrayOfClassifiedDirectory></FilterDirectories></ToolGlobalOptions></DftMgr>")
    End Sub

    ''' <summary>
    ''' Backslashes become forward slashes before GetFileName so the last segment is found whichever
    ''' separator the platform uses: "..\B\Bolt.par" gives Name "Bolt.par:1", while
    ''' OccurrenceFileName keeps the relative path as written.
    ''' </summary>
    Private Shared Function Occ(file As String, Optional qty As Integer = 1) As String
        Return String.Format("<Occurrence Name=""{0}:1"" OccurrenceFileName=""{1}"" Quantity=""{2}"" />", IO.Path.GetFileName(file.Replace("\", "/")), file, qty)
    End Function

    Private Sub Asm(dir As String, name As String, number As String, ParamArray occs() As String)
        Write(dir, name, "<AssemblyDocument>" & Props(number) & String.Join("", occs) & "</AssemblyDocument>", 0)
    End Sub

    Private Sub Part(dir As String, name As String, root As String, number As String)
        Write(dir, name, "<" & root & ">" & Props(number) & "</" & root & ">", 0)
    End Sub

    Private Sub Draft(dir As String, name As String, model As String, secondsFromModel As Integer)
        Write(dir, name, "<DraftDocument><ModelLinks><ModelLink FileName=""" & model & """ /></ModelLinks>" &
              "<Section Type=""igWorkingSection""><Sheet Name=""Sheet1""><DrawingView Name=""Front"" ModelLink=""1"" /></Sheet></Section></DraftDocument>", secondsFromModel)
    End Sub

    ''' <summary>
    ''' The Document Number is what the finder later reports as a model's ItemID (B-1 for Bolt.par);
    ''' every model gets revision A.
    ''' </summary>
    Private Shared Function Props(number As String) As String
        Return "<PropertySets><PropertySet Name=""ProjectInformation""><Property Name=""Document Number"" Value=""" & number & """ />" &
               "<Property Name=""Revision"" Value=""A"" /></PropertySet></PropertySets>"
    End Function

    ''' <summary>
    ''' The timestamp is set after the write, because writing the file would otherwise leave the
    ''' current time as its last-write time.
    ''' </summary>
    Private Sub Write(dir As String, name As String, xml As String, secondsFromModel As Integer)
        Dim full As String = Path.Combine(dir, name)
        File.WriteAllText(full, "<?xml version=""1.0"" encoding=""utf-8""?>" & xml)
        File.SetLastWriteTime(full, ModelTime.AddSeconds(secondsFromModel))
    End Sub

    Public Function PathOf(dir As String, name As String) As String
        Return Path.Combine(dir, name)
    End Function

    ''' <summary>
    ''' A failure to delete, such as a file still held open, is ignored so that clean-up cannot fail
    ''' a test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(Root, True)
        Catch ex As Exception
        End Try
    End Sub
End Class

''' <summary>
''' The drawing finder's jobs on the stand-in files. Every test starts the tool as the add-in would
''' (VALRETIATool.InitializeToolEx with the application and the global preferences folder).
''' </summary>
Public Class DrawingFinderTests
    Implements IDisposable

    ''' <summary>
    ''' Field initializers run before the constructor body, so the sample files and the preferences
    ''' exist before the tool starts; xUnit builds a new instance for each test, so each test gets
    ''' fresh files.
    ''' </summary>
    Private ReadOnly _Data As New SampleData
    Private ReadOnly _App As New SEStandIn.Application
    Private ReadOnly _Tool As New Tool

    Public Sub New()
        ' ModelFilter is reached through its type rather than through an instance, so its state
        ' outlives a test; resetting it here keeps a filter left on elsewhere from hiding rows.
        ModelFilter.FilterOn = False
        ModelFilter.FilterTypes.Clear()
        ' the user's private preferences go into this test's own folder
        System.Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _Data.Root)
        ' This must come before InitializeToolEx so the tool takes its application info, and with
        ' it its Languages folder, from its own assembly.
        SolidEdgeHostInfo.UseToolAssemblyAsApplication(GetType(Tool))
        Assert.True(_Tool.InitializeToolEx("en-US", CObj(_App), _Data.PrefsDir))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The tool is terminated before the folder holding its preferences is deleted, and the
        ' variable is cleared so that later code does not point at the deleted folder.
        _Tool.TerminateTool()
        System.Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Nothing)
        _Data.Dispose()
    End Sub

    ''' <summary>
    ''' Opening the file makes it the active document that SetTopDocument reads; S0 to S7 are
    ''' placeholder status names. Only an assembly top needs ReadAssemblyElements, because a part's
    ''' drawings are already present after SetTopDocument.
    ''' </summary>
    Private Function ReadTop(file As String) As ElementData
        _App.Documents.Open(file)
        Dim data As New ElementData(Tool.ToolOptions, Tool.ToolNls)
        data.StandardElementDisplayName = "Model"
        For i As Integer = 0 To 7
            data.SEStatusNames.Add("S" & i)
        Next
        data.DoNotActivateOccurences = False
        data.SetTopDocument(_App, Tool.SolidEdgeVersion, Tool.ManagedMode)
        If data.TopIsAssembly Then data.ReadAssemblyElements(_App)
        Return data
    End Function

    Private Function Model(data As ElementData, name As String) As BaseModelInfo
        ' Single throws when the name is absent or appears twice, so each lookup also checks that
        ' a model occurring several times in the tree has exactly one entry in ElementDict.
        Return data.ElementDict.Values.Single(Function(m) m.ModelFile.FileName = name)
    End Function

    Private Shared Function DraftNames(m As BaseModelInfo) As String()
        ' Ordinal order puts "Plate-detail.dft" before "Plate.dft" because '-' (0x2D) sorts before
        ' '.' (0x2E); the expected arrays rely on this.
        Return m.DependentFiles.Select(Function(f) f.FileName).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray
    End Function

    <Fact>
    Public Sub ReadingAnAssemblyFindsEveryModelAndItsDrawings()
        Dim data As ElementData = ReadTop(_Data.PathOf(_Data.DirA, "Top.asm"))

        Assert.Equal(VALRETIA.SETool.DrawingFinder.BaseModelInfo.EManagedMode.Unmanaged, Tool.ManagedMode)
        Assert.Equal({"Bolt.par", "Cover.psm", "Plate.par", "Sub1.asm", "Sub2.asm", "Top.asm", "Washer.par"},
                     data.ElementDict.Values.Select(Function(m) m.ModelFile.FileName).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray)
        Assert.Equal({"Top.dft"}, DraftNames(Model(data, "Top.asm")))
        Assert.Equal({"Plate-detail.dft", "Plate.dft"}, DraftNames(Model(data, "Plate.par")))
        Assert.Equal({"Bolt.dft"}, DraftNames(Model(data, "Bolt.par")))
        Assert.Equal({"Sub2.dft"}, DraftNames(Model(data, "Sub2.asm")))
        Assert.Empty(Model(data, "Washer.par").DependentFiles)
        Assert.Equal("B-1", Model(data, "Bolt.par").ItemID)
        ' one row per drawing (5), one row for each model without drawing (Sub1, Washer, Cover)
        Assert.Equal(5 + 3, data.GenerateDisplayList.Count)
    End Sub

    <Fact>
    Public Sub ASecondReadDoesNotRepeatTheDrawings()
        Dim data As ElementData = ReadTop(_Data.PathOf(_Data.DirA, "Top.asm"))
        ' Reading the elements a second time on the same data must not add the drawings again:
        ' there are still five in all (Top, Plate, Plate-detail, Bolt, Sub2).
        data.ReadAssemblyElements(_App)
        Assert.Equal({"Top.dft"}, DraftNames(data.TopInfo))
        Assert.Equal(5, data.GetDraftCount)
    End Sub

    <Fact>
    Public Sub APartAloneListsItsDrawingsAtOnce()
        Dim data As ElementData = ReadTop(_Data.PathOf(_Data.DirA, "Plate.par"))
        Assert.True(data.TopIsPartDoc)
        Assert.Equal({"Plate-detail.dft", "Plate.dft"}, DraftNames(data.TopInfo))
        ' Both rows carry a drawing, so a part with two drafts gives two rows and no empty drawing
        ' row.
        Assert.Equal(2, data.GenerateDisplayList.Count)
    End Sub

    <Fact>
    Public Sub ADrawingMoreThanTenSecondsOlderThanItsModelIsOutOfDate()
        Dim rows As List(Of DisplayModelInfo) = ReadTop(_Data.PathOf(_Data.DirA, "Top.asm")).GenerateDisplayList
        Dim outOfDate = rows.Where(Function(r) r.DraftIsOutOfDate).Select(Function(r) r.DraftFile.FileName).ToArray
        Assert.Equal({"Bolt.dft"}, outOfDate)
        ' a model without drawing has an empty drawing row that is never out of date
        Assert.False(rows.Single(Function(r) r.ModelFile.FileName = "Washer.par").DraftIsOutOfDate)
    End Sub

    <Fact>
    Public Sub TheTypeFilterHidesAndShowsElementTypes()
        Dim data As ElementData = ReadTop(_Data.PathOf(_Data.DirA, "Top.asm"))
        ' The class names come from the directory classification in DftMgr.xml, collected over the
        ' models found by the read.
        ModelFilter.AddFoundTypesInAssembly(data)
        Assert.Equal({"Own part", "Purchased"}, ModelFilter.DisplayTypes.OrderBy(Function(t) t, StringComparer.Ordinal).ToArray)

        ModelFilter.FilterOn = True
        ' The first toggle returns True and hides "Purchased", so every model in B (Bolt, Sub2,
        ' Washer, Cover) drops out. Distinct is needed because Plate still has two drawing rows.
        Assert.True(ModelFilter.ToggleFilterType("Purchased"))
        Dim shown = data.GenerateDisplayList.Select(Function(r) r.ModelFile.FileName).Distinct.OrderBy(Function(n) n, StringComparer.Ordinal).ToArray
        Assert.Equal({"Plate.par", "Sub1.asm", "Top.asm"}, shown)

        Assert.False(ModelFilter.ToggleFilterType("Purchased"))
        Assert.Equal(8, data.GenerateDisplayList.Count)
        ModelFilter.FilterOn = False
    End Sub

    <Fact>
    Public Sub ShowOnlySelectedChangesTheOccurrencesVisibility()
        Dim data As ElementData = ReadTop(_Data.PathOf(_Data.DirA, "Top.asm"))
        ' The list holds the key of Bolt's model file. The change is saved so that the visibility
        ' can be read back from Top.asm's XML.
        data.ChangeOccurrenceVisibility(New List(Of String) From {Model(data, "Bolt.par").ModelFile.Key})
        CType(_App.ActiveDocument, SEStandIn.Document).Save()

        Dim top As XDocument = XDocument.Load(_Data.PathOf(_Data.DirA, "Top.asm"))
        ' A missing Visible attribute yields Nothing, and the asserts below treat that as visible
        ' through If(..., "true").
        Dim visible = Function(name As String) CStr(top.Root.Elements("Occurrence").Single(Function(o) CStr(o.Attribute("Name")) = name).Attribute("Visible"))
        Assert.Equal("false", visible("Plate.par:1").ToLower)
        Assert.Equal("false", visible("Sub2.asm:1").ToLower)
        Assert.NotEqual("false", If(visible("Bolt.par:1"), "true").ToLower)
        ' Sub1 holds a Bolt, so it is shown as its parent
        Assert.NotEqual("false", If(visible("Sub1.asm:1"), "true").ToLower)
    End Sub

    <Fact>
    Public Sub ReadingAPartAfterAnAssemblyClearsTheAssemblyFlag()
        Dim data As ElementData = ReadTop(_Data.PathOf(_Data.DirA, "Top.asm"))
        _App.Documents.Open(_Data.PathOf(_Data.DirA, "Plate.par"))
        ' The same ElementData is reused: after Top.asm was read, a part becomes the top, and
        ' TopIsAssembly must not keep its earlier value.
        data.SetTopDocument(_App, Tool.SolidEdgeVersion, Tool.ManagedMode)
        Assert.True(data.TopIsPartDoc)
        Assert.False(data.TopIsAssembly)
    End Sub

    <Fact>
    Public Sub AParserSkipFromTheFirstHandlerIsKeptWhenALaterOneContinues()
        _App.Documents.Open(_Data.PathOf(_Data.DirA, "Top.asm"))
        Dim parser As New SEAssemblyBaseParser
        Dim leaves As New List(Of String)
        ' Both pre-branch handlers run for each branch. The first asks to skip Sub1.asm:1 and the
        ' second continues, and the combined result must still be the skip. The leaf handler
        ' records occurrence paths in traversal order.
        parser.AddPreBranchDelegate(Function(n, first) If(n.Name = "Sub1.asm:1", ISEAssemblyParserDelegates.EAsmParserDelegateResult.SkipElement, ISEAssemblyParserDelegates.EAsmParserDelegateResult.ContinueParse))
        parser.AddPreBranchDelegate(Function(n, first) ISEAssemblyParserDelegates.EAsmParserDelegateResult.ContinueParse)
        parser.AddLeafDelegate(Function(n, first)
                                   leaves.Add(n.OccurrencePath)
                                   Return ISEAssemblyParserDelegates.EAsmParserDelegateResult.ContinueParse
                               End Function)
        Assert.True(parser.TraverseAssembly(CType(_App.ActiveDocument, SolidEdgeAssembly_VALRETIA.AssemblyDocument)))
        ' Sub1's children (Plate again, Bolt) are skipped, so Bolt is first met at the top level
        Assert.Equal({"/Plate.par:1", "/Sub2.asm:1/Washer.par:1", "/Sub2.asm:1/Cover.psm:1", "/Bolt.par:1"}, leaves)
    End Sub

    <Fact>
    Public Sub AParseAbortedAtTheTopReportsAbortedAfterwards()
        _App.Documents.Open(_Data.PathOf(_Data.DirA, "Top.asm"))
        Dim parser As New SEAssemblyBaseParser
        ' An abort at the very first branch makes TraverseAssembly return False, and
        ' TraverseResult still reports ParseAborted after the call has returned.
        parser.AddPreBranchDelegate(Function(n, first) ISEAssemblyParserDelegates.EAsmParserDelegateResult.AbortParse)
        Assert.False(parser.TraverseAssembly(CType(_App.ActiveDocument, SolidEdgeAssembly_VALRETIA.AssemblyDocument)))
        Assert.Equal(ISEAssemblyParser.EAsmParserResult.ParseAborted, parser.TraverseResult)
    End Sub

    <Fact>
    Public Sub TheCheckedDrawingsOpenAfterTheCommand()
        _App.Documents.Open(_Data.PathOf(_Data.DirA, "Top.asm"))
        ' Drafts queued between this event and RaiseAfterCommandRun with the same id are opened
        ' only at the after event: at the count check below, only Top.asm is open.
        _App.Events.RaiseBeforeCommandRun(4711)
        Using dlg As New FrmDrawingFinder
            dlg.ReadElements()
            For Each item As System.Windows.Forms.ListViewItem In dlg.ListDrawings.Items
                Dim row = CType(CType(item, BrightIdeasSoftware.OLVListItem).RowObject, DisplayModelInfo)
                ' HasDraft keeps out the empty drawing rows of models without drawings. Both Plate
                ' drafts are checked, so two are queued.
                item.Checked = row.HasDraft AndAlso row.ModelFile.FileName = "Plate.par"
            Next
            Assert.Equal(2, dlg.QueueCheckedDrafts())
        End Using
        Assert.Equal(1, _App.Documents.Count)
        _App.Events.RaiseAfterCommandRun(4711)
        ' After the after-command event the two Plate drafts are open next to Top.asm, and
        ' DisplayAlerts is True.
        Assert.Equal({"Plate-detail.dft", "Plate.dft", "Top.asm"}, _App.DocumentsList.OpenDocs.Select(Function(d) d.Name).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray)
        Assert.True(_App.DisplayAlerts)
    End Sub

    <Fact>
    Public Sub TheColumnLayoutIsKept()
        _App.Documents.Open(_Data.PathOf(_Data.DirA, "Top.asm"))
        Using dlg As New FrmDrawingFinder
            dlg.Show()
            ' Width and visibility changed on a shown form are stored in PrivateConfig by column
            ' index when it closes, and the second form restores them when shown.
            dlg.ListDrawings.AllColumns(3).Width = 222
            dlg.ListDrawings.AllColumns(4).IsVisible = False
            dlg.Close()
        End Using
        Assert.Equal(222, Tool.ToolOptions.PrivateConfig.ListColWidth(3))
        Assert.False(Tool.ToolOptions.PrivateConfig.ListColVisible(4))
        Using dlg As New FrmDrawingFinder
            dlg.Show()
            Assert.Equal(222, dlg.ListDrawings.AllColumns(3).Width)
            Assert.False(dlg.ListDrawings.AllColumns(4).IsVisible)
            dlg.Close()
        End Using
    End Sub

End Class

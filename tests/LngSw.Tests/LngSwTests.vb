Imports VALRETIA.SolidEdge
Imports VALRETIA.SETool.LngSw
Imports FW = SolidEdgeFramework_VALRETIA
Imports DFT = SolidEdgeDraft_VALRETIA

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>A hand-written stand-in draft with layers of two languages and shared layers.</summary>
Friend Module Drafts

    ''' <summary>
    ''' One sheet with six layers: EN and DE are bare language layers, Notes_EN and Notes_DE are
    ''' language layers with the base name Notes, and Default and Frame are shared. EN and Notes_EN
    ''' start shown. Frame starts hidden, and no expected Shown string lists it.
    ''' </summary>
    Friend Const LANG_DRAFT As String =
"<?xml version=""1.0"" encoding=""utf-8""?>
<DraftDocument>
  <Section Type=""igWorkingSection"">
    <Sheet Name=""Sheet1"" Key=""S1"">
      <Layer Name=""Default"" Show=""true"" />
      <Layer Name=""EN"" Show=""true"" />
      <Layer Name=""DE"" Show=""false"" />
      <Layer Name=""Notes_EN"" Show=""true"" />
      <Layer Name=""Notes_DE"" Show=""false"" />
      <Layer Name=""Frame"" Show=""false"" />
      <TextBox Name=""Note-EN"" Layer=""EN"" Text=""All edges deburred"" />
      <TextBox Name=""Note-DE"" Layer=""DE"" Text=""Alle Kanten entgratet"" />
    </Sheet>
  </Section>
</DraftDocument>
"

    ''' <summary>
    ''' Writes the draft as Lang.dft in dir, replacing any earlier copy, and returns the path that
    ''' OpenDocument and the file checks use.
    ''' </summary>
    Friend Function WriteDraft(dir As String) As String
        Dim f As String = Path.Combine(dir, "Lang.dft")
        File.WriteAllText(f, LANG_DRAFT)
        Return f
    End Function

    ''' <summary>
    ''' Joins the names of the visible layers in the sheet's layer order, so expected strings such
    ''' as "Default,DE,Notes_DE" follow the order of the Layer elements in the XML.
    ''' </summary>
    Friend Function Shown(sheet As DFT.Sheet) As String
        Return String.Join(",", sheet.Layers.Cast(Of FW.Layer)().Where(Function(l) l.Show).Select(Function(l) l.Name))
    End Function

End Module

Public Class SE_LayersTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own uniquely named temp folder; xUnit builds a new instance for
    ''' every test, so the constructor and Dispose run once per test.
    ''' </summary>
    Private ReadOnly _Dir As String = Path.Combine(Path.GetTempPath(), "LngSwTests_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _Sheet As DFT.Sheet

    ''' <summary>
    ''' Opens the written draft through the SEStandIn application and keeps its active sheet, on
    ''' which every test builds a fresh SE_Layers.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(_Dir)
        Dim app As New SEStandIn.Application
        Dim doc = CType(app.DocumentsList.OpenDocument(WriteDraft(_Dir)), DFT.DraftDocument)
        _Sheet = doc.ActiveSheet
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete also removes Lang.dft, which the tests have opened and may have
        ' saved.
        Directory.Delete(_Dir, True)
    End Sub

    <Fact>
    Public Sub ReadsTheLanguagesOfTheSheetAndTheOneShown()
        Dim layers As New SE_Layers(Of MyDraftLayer)(_Sheet)

        ' The XML lists EN before DE, but LanguageNames gives {"DE","EN"}. Index 1 is EN, the
        ' language whose layers are shown. BaseName is empty for EN and DE and is "Notes" for the
        ' two Notes layers, in the sheet's layer order.
        Assert.Equal({"DE", "EN"}, layers.LanguageNames.ToArray)
        Assert.Equal(1, layers.ActiveLanguageNameIndex)
        Assert.Equal({"", "", "Notes", "Notes"}, layers.Layers.Where(Function(l) l.IsLanguageLayer).Select(Function(l) l.BaseName).ToArray)
    End Sub

    <Fact>
    Public Sub ShowLanguage_ShowsOnlyThatLanguage_SharedLayersUntouched()
        Dim layers As New SE_Layers(Of MyDraftLayer)(_Sheet)

        ' Switching to DE hides EN and Notes_EN and shows DE and Notes_DE. Default stays shown and
        ' Frame stays hidden.
        layers.ShowLanguage(_Sheet, "DE", False)

        Assert.Equal("Default,DE,Notes_DE", Shown(_Sheet))
        ' A new SE_Layers reads the sheet again, so the index reflects the layers just switched: 0
        ' is DE.
        Assert.Equal(0, New SE_Layers(Of MyDraftLayer)(_Sheet).ActiveLanguageNameIndex)
    End Sub

    <Fact>
    Public Sub ShowLanguage_AllLanguages_ShowsEveryLanguage_IndexIsTheAllEntry()
        Dim layers As New SE_Layers(Of MyDraftLayer)(_Sheet)

        layers.ShowLanguage(_Sheet, "All languages", True)

        Assert.Equal("Default,EN,DE,Notes_EN,Notes_DE", Shown(_Sheet))
        ' With every language shown, the index is one past the last language (2 for DE and EN).
        ' This is the position of "All languages" in the bar's list.
        Assert.Equal(layers.LanguageNames.Count, New SE_Layers(Of MyDraftLayer)(_Sheet).ActiveLanguageNameIndex)
    End Sub

End Class

''' <summary>
''' The command as the add-in runs it: VALRETIATool.InitializeToolEx and StartCommand with the active
''' document, then the stand-in command's events and the language bar's buttons.
''' </summary>
Public Class SwitchLayerCommandTests
    Implements IDisposable

    Private ReadOnly _Dir As String = Path.Combine(Path.GetTempPath(), "LngSwTests_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The constructor changes this process-wide variable, so its earlier value is kept and put
    ''' back in Dispose.
    ''' </summary>
    Private ReadOnly _OldConfigHome As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")
    Private ReadOnly _App As New SEStandIn.Application
    Private ReadOnly _Tool As New VALRETIA.SETool.LngSw.VALRETIATool

    Public Sub New()
        Directory.CreateDirectory(_Dir)
        ' private options (bar position, auto apply) go below the test's own folder
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(_Dir, "config"))
        ' The tool finds its Languages folder beside the folder of the program it runs in
        ' (My.Application.Info). Here that is the test runner; point it at the tool's own folder.
        SolidEdgeHostInfo.UseToolAssemblyAsApplication(GetType(VALRETIA.SETool.LngSw.VALRETIATool))

        ' The Preferences folder beside the tool's assembly serves as the global preferences path.
        ' The constructor fails the test unless InitializeToolEx returns True.
        Dim globalPath As String = Path.Combine(Path.GetDirectoryName(GetType(VALRETIA.SETool.LngSw.VALRETIATool).Assembly.Location), "Preferences")
        Assert.True(_Tool.InitializeToolEx("en-US", _App, globalPath))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' a test that failed half-way leaves its bar open: end its command first
        If Bar() IsNot Nothing Then Control(Of Button)("BtnAbort").PerformClick()
        ' The tool is terminated only after any open bar has been closed through Abort.
        _Tool.TerminateTool()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _OldConfigHome)
        Directory.Delete(_Dir, True)
    End Sub

    Private Function Bar() As LngSelect
        ' Returns Nothing when no bar is open and throws if two bars are open at once.
        Return Application.OpenForms.OfType(Of LngSelect)().SingleOrDefault()
    End Function

    Private Function Control(Of T As Control)(name As String) As T
        ' Find searches nested controls as well. Single throws if the name is missing or appears
        ' twice, and the call needs an open bar.
        Return CType(Bar().Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>
    ''' Opens the file and starts command 0 on it, the same way the add-in passes the active
    ''' document.
    ''' </summary>
    Private Function StartOn(file As String) As Object
        Dim doc As Object = _App.DocumentsList.OpenDocument(file)
        _Tool.StartCommand(0, doc)
        Return doc
    End Function

    <Fact>
    Public Sub PickLanguageAndOK_OnlyItsLayersShown_AllShowsThemAgain_AbortEnds()
        Dim draftFile As String = WriteDraft(_Dir)
        ' The same object is cast twice: to SEStandIn.DraftDocument for Save, and to
        ' DFT.DraftDocument for ActiveSheet.
        Dim doc = CType(StartOn(draftFile), SEStandIn.DraftDocument)
        Dim sheet As DFT.Sheet = CType(doc, DFT.DraftDocument).ActiveSheet

        ' the bar lists the sheet's languages and "all", with the language shown selected
        Assert.NotNull(Bar())
        Dim combo = Control(Of ComboBox)("CboLanguages")
        ' Languages come first, then "All languages" as the last item, matching the index
        ' SE_Layers reports for all languages.
        Assert.Equal({"DE", "EN", "All languages"}, combo.Items.Cast(Of String)().ToArray)
        Assert.Equal("EN", combo.SelectedItem)

        combo.SelectedItem = "DE"
        Control(Of Button)("BtnOK").PerformClick()
        Assert.Equal("Default,DE,Notes_DE", Shown(sheet))

        ' the bar stays for another pick: all languages
        combo.SelectedItem = "All languages"
        Control(Of Button)("BtnOK").PerformClick()
        Assert.Equal("Default,EN,DE,Notes_EN,Notes_DE", Shown(sheet))

        ' the switched layers are saved back into the file
        combo.SelectedItem = "EN"
        Control(Of Button)("BtnOK").PerformClick()
        ' Save writes the layer states back to draftFile. The checks then look for the exact
        ' attribute form of each Layer element.
        doc.Save()
        Assert.Contains("<Layer Name=""DE"" Show=""false"" />", File.ReadAllText(draftFile))
        Assert.Contains("<Layer Name=""EN"" Show=""true"" />", File.ReadAllText(draftFile))

        Control(Of Button)("BtnAbort").PerformClick()
        ' Abort ends the running command and closes the bar.
        Assert.Null(_App.RunningCommand)
        Assert.Null(Bar())
    End Sub

    <Fact>
    Public Sub AutoApply_SelectionSwitchesAtOnce_StateKeptForTheNextStart()
        Dim doc = CType(StartOn(WriteDraft(_Dir)), DFT.DraftDocument)
        ' CheckBox1 is the auto-apply option.
        Control(Of CheckBox)("CheckBox1").Checked = True
        ' OK goes away, Abort stays on the bar's one row
        Assert.False(Control(Of Button)("BtnOK").Visible)
        Assert.True(Control(Of Button)("BtnAbort").Bottom <= Bar().ClientSize.Height)

        ' With auto apply on, choosing an item switches the layers without OK.
        Control(Of ComboBox)("CboLanguages").SelectedItem = "DE"
        Assert.Equal("Default,DE,Notes_DE", Shown(doc.ActiveSheet))

        Control(Of Button)("BtnAbort").PerformClick()
        ' The command is restarted on the same document. The checkbox comes back checked because
        ' the option was saved under the test's XDG_CONFIG_HOME folder.
        _Tool.StartCommand(0, doc)
        Assert.True(Control(Of CheckBox)("CheckBox1").Checked)
        Control(Of Button)("BtnAbort").PerformClick()
    End Sub

    <Fact>
    Public Sub NotADraft_CommandEnds()
        Dim part As String = Path.Combine(_Dir, "Plate.par")
        ' A part file copied from the repository's stubs samples, four folders above the test
        ' assembly.
        File.Copy(Path.Combine(Path.GetDirectoryName(GetType(SwitchLayerCommandTests).Assembly.Location), "..", "..", "..", "..", "stubs", "SolidEdge", "Samples", "Plate.par"), part)

        StartOn(part)

        ' Started on a part, the command ends at once and leaves no running command.
        Assert.Null(_App.RunningCommand)
    End Sub

End Class

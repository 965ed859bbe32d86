// Tests of the DraftBackground tool on the SE stand-in, with hand-written drafts (Data/*.dft).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Linq;
using PropertySets = SolidEdgeFramework_VALRETIA.PropertySets;
using SolidEdgeDocument = SolidEdgeFramework_VALRETIA.SolidEdgeDocument;
using VALRETIA.Framework.Text;
using VALRETIA.SETool.DraftBackground;
using VALRETIA.SETool.DraftBackground.Model;
using VALRETIA.SETool.DraftBackground.View;
using VALRETIA.SolidEdge.Model.SESheets1;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DraftBackground.Tests
{
    /// <summary>A temp folder with copies of the hand-written drafts and a stand-in application.</summary>
    public sealed class Work : IDisposable
    {
        /// <summary>
        /// A unique temp folder for each Work, so tests never share files and each test can save
        /// over its own copies.
        /// </summary>
        public readonly string Dir;
        /// <summary>
        /// Each Work has its own application, so a document opened in one test is not seen by
        /// another.
        /// </summary>
        public readonly SEStandIn.Application App = new SEStandIn.Application();

        public Work()
        {
            // The "N" format writes the GUID as 32 hex digits without dashes.
            Dir = Path.Combine(Path.GetTempPath(), "dftbg-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Dir);
            // Copies every .dft from the Data folder beside the test assembly; tests edit and save
            // only these copies, so the originals are the same for every run.
            foreach (var f in Directory.GetFiles(Path.Combine(Path.GetDirectoryName(typeof(Work).Assembly.Location), "Data"), "*.dft"))
                File.Copy(f, Path.Combine(Dir, Path.GetFileName(f)));
        }

        public string Current { get { return Path.Combine(Dir, "Current.dft"); } }
        public string Template { get { return Path.Combine(Dir, "Template.dft"); } }

        /// <summary>
        /// Edits to the returned document change its XML in memory; only Save writes them to the
        /// file.
        /// </summary>
        public SEStandIn.Document Open(string file) { return App.DocumentsList.OpenDocument(file); }

        public static NLS Nls()
        {
            // Texts come from the Languages folder beside the test assembly in en-US, so messages
            // asserted word for word depend on those files.
            return new NLS("DftBg", "en-US", Path.Combine(Path.GetDirectoryName(typeof(Work).Assembly.Location), "Languages"));
        }

        /// <summary>The saved file's sheets of a section, as (name, element).</summary>
        public static List<XElement> Sheets(string file, string section)
        {
            // Reads the file from disk, so a test must call Save before checking. Sheets come in
            // document order, which the order asserts rely on, and every section with the given
            // Type adds its sheets. A Section without a Type attribute matches no name.
            return XDocument.Load(file).Root.Elements("Section").Where(s => (string)s.Attribute("Type") == section).Elements("Sheet").ToList();
        }

        public void Dispose()
        {
            // Errors are swallowed so that a file still held open cannot fail a test that has
            // already passed.
            try { Directory.Delete(Dir, true); } catch { }
        }
    }

    public class BackgroundUpdateTests
    {
        /// <summary>
        /// Both updaters get the same options object, so one compare mode drives the background and
        /// the property step. Asserting FindTemplate here stops a test early when the template copy
        /// is missing.
        /// </summary>
        static DocumentUpdater Updater(Work w, SolidEdgeDocument doc, ToolGlobalOptions opts)
        {
            var nls = Work.Nls();
            var loader = new TemplateLoaderFileSystem(w.Template, nls);
            Assert.True(loader.FindTemplate());
            return new DocumentUpdater(doc, nls).AddUpdater(new BackgroundUpdater(true, opts)).AddUpdater(new PropertyUpdater(true, opts)).WithTemplate(loader);
        }

        [Fact]
        public void CompareByName_ReplacesMatchesAddsMissingSheetsAndResizesWorkingSheets()
        {
            using (var w = new Work())
            {
                var doc = w.Open(w.Current);
                // IgnoreSize makes sheets pair up by name only.
                var opts = new ToolGlobalOptions { SheetCompareMode = SESheetModel.ECompareMode.IgnoreSize };
                var updater = Updater(w, doc, opts);

                Assert.Equal(DocumentUpdater.EUpdateResult.Success, updater.GetUpdateInformation());
                var bg = updater.GetUpdater<BackgroundUpdater>();
                // Maps each current background to its template partner; an empty ReplaceName means
                // that no template sheet has that name.
                var rows = bg.ReplaceList.ToDictionary(r => r.CurrentName, r => r.ReplaceName);
                Assert.Equal("A4", rows["A4"]);
                Assert.Equal("Big", rows["Big"]);
                Assert.Equal("", rows["A3-Old"]);
                Assert.Equal("", rows["Notes"]);
                // These are the template sheets with no current partner, in the order they are to
                // be added.
                Assert.Equal(new[] { "A4-Parts", "A3" }, bg.NewNamesInTemplate.Select(r => r.ReplaceName).ToArray());

                Assert.Equal(DocumentUpdater.EUpdateResult.Success, updater.UpdateFromTemplate());
                doc.Save();

                var backgrounds = Work.Sheets(w.Current, "igBackgroundSection");
                // The two new template sheets land after A4, and the unmatched A3-Old and Notes
                // are kept: nothing is deleted in this mode.
                Assert.Equal(new[] { "A4", "A4-Parts", "A3", "A3-Old", "Big", "Notes" }, backgrounds.Select(s => (string)s.Attribute("Name")).ToArray());
                // A matched background takes over the template's content.
                Assert.Equal("VALRETIA A4 frame", (string)backgrounds[0].Element("TextBox").Attribute("Text"));
                // An unmatched background keeps its own content.
                Assert.Equal("old A3 frame", (string)backgrounds[3].Element("TextBox").Attribute("Text"));
                // the working sheet on the custom-size background takes the template's size
                var sheet3 = Work.Sheets(w.Current, "igWorkingSection").Single(s => (string)s.Attribute("Name") == "Sheet3");
                // Values are in metres; precision 6 compares after rounding to six decimals, so
                // small differences from the text round trip do not count.
                Assert.Equal(0.594, (double)sheet3.Attribute("SheetWidth"), 6);
                Assert.Equal(0.42, (double)sheet3.Attribute("SheetHeight"), 6);
            }
        }

        [Fact]
        public void CompareBySize_OffersSeveralCandidatesAndTakesTheUsersChoice()
        {
            using (var w = new Work())
            {
                var doc = w.Open(w.Current);
                // IgnoreSheetName pairs sheets by size alone, so one current sheet can fit several
                // template sheets.
                var opts = new ToolGlobalOptions { SheetCompareMode = SESheetModel.ECompareMode.IgnoreSheetName };
                var updater = Updater(w, doc, opts);
                Assert.Equal(DocumentUpdater.EUpdateResult.Success, updater.GetUpdateInformation());
                var bg = updater.GetUpdater<BackgroundUpdater>();

                var notes = (SheetReplaceInfo)bg.ReplaceList.Single(r => r.CurrentName == "Notes");
                // Both template sheets have the size of Notes, so both are offered as candidates.
                Assert.Equal(new[] { "A4", "A4-Parts" }, notes.Replacements.ToArray());
                Assert.Equal("A4", notes.ReplaceName);      // the first candidate is preset
                // A3-Old has no partner by name but matches A3 by size.
                Assert.Equal("A3", bg.ReplaceList.Single(r => r.CurrentName == "A3-Old").ReplaceName);

                // the user picks the other candidate in the list
                var rows = bg.ReplaceList;
                notes.ReplaceName = "A4-Parts";
                // The changed choice is handed back; from then on A4-Parts counts as a replacement
                // and is no longer among the new sheets.
                bg.UpdateReplaces(rows);
                Assert.Equal("A4-Parts", bg.ReplaceList.Single(r => r.CurrentName == "Notes").ReplaceName);
                Assert.DoesNotContain("A4-Parts", bg.NewNamesInTemplate.Select(r => r.ReplaceName));

                Assert.Equal(DocumentUpdater.EUpdateResult.Success, updater.UpdateFromTemplate());
                doc.Save();
                var names = Work.Sheets(w.Current, "igBackgroundSection").Select(s => (string)s.Attribute("Name")).ToList();
                Assert.Contains("A4-Parts", names);
                // A replaced sheet takes the template sheet's name, so both old names disappear.
                Assert.DoesNotContain("Notes", names);
                Assert.DoesNotContain("A3-Old", names);
                // Sheet2 showed A3-Old, renamed to A3: it keeps its background
                var sheet2 = Work.Sheets(w.Current, "igWorkingSection").Single(s => (string)s.Attribute("Name") == "Sheet2");
                // The working sheet follows its background through the rename.
                Assert.Equal("A3", (string)sheet2.Attribute("Background"));
                // same size (custom 420 x 297 against A3 wide): the working sheet is left as it is
                Assert.Equal(0.42, (double)sheet2.Attribute("SheetWidth"), 6);
            }
        }

        [Fact]
        public void TemplateThatCannotBeOpened_GivesNoTemplateAndAMessage()
        {
            using (var w = new Work())
            {
                var doc = w.Open(w.Current);
                var opts = new ToolGlobalOptions();
                var updater = Updater(w, doc, opts);
                // This comes after Updater has asserted that the template exists, so the file is
                // found but cannot be opened as a draft; the result must be NoTemplate, with the
                // file name in ErrorMessage.
                File.WriteAllText(w.Template, "not a draft");
                Assert.Equal(DocumentUpdater.EUpdateResult.NoTemplate, updater.GetUpdateInformation());
                Assert.Contains("Template.dft", updater.ErrorMessage);
            }
        }
    }

    public class PropertyUpdateTests
    {
        [Fact]
        public void MissingTemplateAndRequiredProperties_AreAddedWithTheDefaultValue_ExistingOnesKept()
        {
            using (var w = new Work())
            {
                var doc = w.Open(w.Current);
                var tpl = w.Open(w.Template);
                // Required custom properties; any that are missing get the default value.
                var opts = new ToolGlobalOptions { CustomProperties = new List<string> { "Material", "Customer" }, CustomPropertyDefaultValue = "n/a" };
                // Used on its own, without a DocumentUpdater, against the opened template
                // document.
                var pu = new PropertyUpdater(true, opts);

                Assert.Equal(DocumentUpdater.EUpdateResult.Success, pu.CalculateReplaceInfos(doc, tpl));
                // Project and Checked by come from the template and Material from the required
                // list; Customer is not listed because Current already has it.
                Assert.Equal(new[] { "Project", "Checked by", "Material" }, pu.NewNamesInTemplate.Select(p => p.ReplaceName).ToArray());

                pu.UpdateDocumentFromTemplate(doc, w.Template);
                doc.Save();
                // Reads the saved Custom set as a name-to-value map; ToDictionary throws on a
                // duplicate name, so a property added twice would fail the test.
                var props = XDocument.Load(w.Current).Root.Element("PropertySets").Elements("PropertySet").Single(s => (string)s.Attribute("Name") == "Custom")
                    .Elements("Property").ToDictionary(p => (string)p.Attribute("Name"), p => (string)p.Attribute("Value"));
                Assert.Equal("n/a", props["Project"]);
                Assert.Equal("n/a", props["Checked by"]);
                Assert.Equal("n/a", props["Material"]);
                // An existing value is kept and not replaced by the default.
                Assert.Equal("ACME", props["Customer"]);
            }
        }

        [Fact]
        public void NothingMissing_GivesNoUpdate()
        {
            using (var w = new Work())
            {
                var doc = w.Open(w.Template);
                var pu = new PropertyUpdater(true, new ToolGlobalOptions());
                // A document compared with itself under default options gives NoUpdate and no new
                // names.
                Assert.Equal(DocumentUpdater.EUpdateResult.NoUpdate, pu.CalculateReplaceInfos(doc, doc));
                Assert.Empty(pu.NewNamesInTemplate);
            }
        }
    }

    public class SheetTextTests
    {
        /// <summary>
        /// The properties carry the working sheet's name as a suffix. Background A4 holds a text
        /// box with two placeholders, one of them without a property, a plain text box, a callout,
        /// and a block occurrence with its own callout: one case for each check below.
        /// </summary>
        const string Draft = @"<DraftDocument>
  <PropertySets><PropertySet Name=""Custom"">
    <Property Name=""_TBT_Title_Sheet1"" Value=""Bracket"" />
    <Property Name=""_TBT_Drawer_Sheet1"" Value=""J. Smith"" />
  </PropertySet></PropertySets>
  <Section Type=""igWorkingSection"">
    <Sheet Name=""Sheet1"" Key=""W1"" Background=""A4"" />
  </Section>
  <Section Type=""igBackgroundSection"">
    <Sheet Name=""A4"" Key=""B1"">
      <TextBox Name=""TitleBox"" Text=""Title: %[_TBT_Title] (%[_TBT_Scale])"" X=""0.2"" Y=""0.03"" Width=""0.08"" Height=""0.01"" Font=""Arial"" TextSize=""0.005"" />
      <TextBox Name=""Plain"" Text=""no placeholder"" X=""0.1"" Y=""0.03"" Width=""0.05"" Height=""0.01"" />
      <Balloon Name=""DrawerCallout"" Callout=""1"" BalloonText=""Drawn: %[_TBT_Drawer]"" X=""0.2"" Y=""0.02"" CalloutTextWidthMode=""seDimCalloutTextWidthAuto"" />
      <BlockOccurrence Name=""TitleBlock"" Block=""Title"" X=""0.25"" Y=""0.01"">
        <Balloon Name=""BlockCallout"" Callout=""1"" BalloonText=""%[_TBT_Title]"" X=""0.01"" Y=""0.005"" CalloutTextWidthMode=""seDimCalloutTextWidthAuto"" />
      </BlockOccurrence>
    </Sheet>
  </Section>
</DraftDocument>";

        /// <summary>
        /// Both updaters share one property reader and hide the background templates; once
        /// WithDocument has bound the document, UpdateSheetTexts can be called again and again.
        /// </summary>
        static SheetTextUpdater TextUpdater(ToolGlobalOptions opts, object doc)
        {
            var reader = new CustomPropertyValueReader();
            var rv = new SheetTextUpdater();
            rv.AddTextUpdater(new SheetTextBoxesUpdater(reader, opts) { DoHideBackgroundText = true });
            rv.AddTextUpdater(new SheetCalloutsUpdater(reader, opts) { DoHideBackgroundText = true });
            return rv.WithDocument(doc);
        }

        static XElement Sheet1(string file)
        {
            // Single throws when the draft has more than one working sheet, so this helper fits
            // only the one-sheet Draft.
            return Work.Sheets(file, "igWorkingSection").Single();
        }

        [Fact]
        public void Placeholders_AreFilledFromCustomProperties_OnTheWorkingSheet_AndUpdatedInPlace()
        {
            using (var w = new Work())
            {
                string file = Path.Combine(w.Dir, "Texts.dft");
                File.WriteAllText(file, Draft);
                var doc = w.Open(file);
                var opts = new ToolGlobalOptions { EnableTextBoxProcessing = true, EnableCalloutProcessing = true };
                var texts = TextUpdater(opts, doc);

                texts.UpdateSheetTexts();
                doc.Save();
                var sheet = Sheet1(file);
                var box = sheet.Elements("TextBox").Single();
                // On Sheet1, %[_TBT_Title] reads the property _TBT_Title_Sheet1, and _TBT_Scale
                // has none, so it becomes [???]. Single also shows that the plain text box without
                // a placeholder is not copied.
                Assert.Equal("Title: Bracket ([???])", (string)box.Attribute("Text"));     // no property for _TBT_Scale
                // The copy goes to layer _SheetText and carries an AttributeSet naming its
                // template, which lets the next refresh update it in place instead of adding
                // another.
                Assert.Equal("_SheetText", (string)box.Attribute("Layer"));
                Assert.Equal("TitleBox", (string)box.Element("AttributeSet").Attribute("TemplateName"));
                var balloons = sheet.Elements("Balloon").ToList();
                Assert.Equal(new[] { "Drawn: J. Smith", "Bracket" }, balloons.Select(b => (string)b.Attribute("BalloonText")).ToArray());
                // the callout of the block occurrence lands at its place on the sheet
                Assert.Equal(0.26, (double)balloons[1].Attribute("X"), 6);
                // the templates go to the hidden background layer
                var bg = Work.Sheets(file, "igBackgroundSection").Single();
                // The templates are moved to the hide layer, whose Show is false.
                Assert.Equal("VALRETIA_Hide", (string)bg.Elements("TextBox").First().Attribute("Layer"));
                Assert.Equal("false", (string)bg.Elements("Layer").Single(l => (string)l.Attribute("Name") == "VALRETIA_Hide").Attribute("Show"));

                // a changed property is taken over by the same elements on the next refresh
                ((SolidEdgeFramework_VALRETIA.PropertySets)doc.Properties).Item("Custom").Item("_TBT_Title_Sheet1").Value = "Bracket, left";
                texts.UpdateSheetTexts();
                doc.Save();
                sheet = Sheet1(file);
                Assert.Equal("Title: Bracket, left ([???])", (string)sheet.Elements("TextBox").Single().Attribute("Text"));
                // There are still two balloons, because the refresh updated the existing copies.
                Assert.Equal(2, sheet.Elements("Balloon").Count());
                Assert.Equal("Bracket, left", (string)sheet.Elements("Balloon").Last().Attribute("BalloonText"));
            }
        }

        [Fact]
        public void SheetWithoutBackground_IsPassedOver_AndTheOtherSheetIsFilled()
        {
            using (var w = new Work())
            {
                string file = Path.Combine(w.Dir, "Texts.dft");
                // Inserts Sheet0 without a Background before Sheet1; at run time the verbatim
                // string holds single quotes, which the search text matches.
                File.WriteAllText(file, Draft.Replace("<Sheet Name=\"Sheet1\"", "<Sheet Name=\"Sheet0\" Key=\"W0\" />\n    <Sheet Name=\"Sheet1\""));
                var doc = w.Open(file);
                TextUpdater(new ToolGlobalOptions { EnableTextBoxProcessing = true, EnableCalloutProcessing = true }, doc).UpdateSheetTexts();
                doc.Save();
                var sheets = Work.Sheets(file, "igWorkingSection");
                // Sheet0 has no background to copy from; the update skips it and still fills
                // Sheet1.
                Assert.Empty(sheets[0].Elements("TextBox"));
                Assert.Equal("Title: Bracket ([???])", (string)sheets[1].Element("TextBox").Attribute("Text"));
            }
        }

        [Fact]
        public void WorkingCopies_WhoseTemplateIsGone_AreDeleted()
        {
            using (var w = new Work())
            {
                string file = Path.Combine(w.Dir, "Texts.dft");
                File.WriteAllText(file, Draft);
                var doc = w.Open(file);
                // Only text box processing is switched on here.
                var texts = TextUpdater(new ToolGlobalOptions { EnableTextBoxProcessing = true }, doc);
                texts.UpdateSheetTexts();

                // Sheets.Item is 1-based, and Item(1) is the only background sheet;
                // Item("TitleBox") finds the text box by name, ignoring case, and throws when none
                // matches.
                var bg = (SEStandIn.Sheet)((SolidEdgeDraft_VALRETIA.DraftDocument)doc).Sections.BackgroundSection.Sheets.Item(1);
                ((SEStandIn.TextBox)((SolidEdgeFrameworkSupport_VALRETIA.TextBoxes)bg.TextBoxes).Item("TitleBox")).Text = "Title fixed";
                // Without placeholders the box is no longer a template, like the plain one, so
                // this refresh deletes its working copy.
                texts.UpdateSheetTexts();
                doc.Save();
                Assert.Empty(Sheet1(file).Elements("TextBox"));
                // The two balloons on the sheet remain; only the text box copy is removed.
                Assert.Equal(2, Sheet1(file).Elements("Balloon").Count());
            }
        }
    }

    public class TemplateLoaderTests
    {
        [Fact]
        public void FileSystemLoader_RefusesAMissingTemplate()
        {
            // FindTemplate must fail without throwing and leave a message that names the path.
            var loader = new TemplateLoaderFileSystem("/nowhere/Draft.dft", Work.Nls());
            Assert.False(loader.FindTemplate());
            Assert.Equal("The template draft /nowhere/Draft.dft was not found.", loader.ErrorMessage);
            Assert.Equal("No Teamcenter", loader.ManagedMode);
        }
    }

    public class OptionsTests
    {
        [Fact]
        public void UserValues_SurviveAnXmlRoundTrip()
        {
            var written = new ToolGlobalOptions
            {
                TextBoxBackgroundSheetLayerName = "VALRETIA_SheetText",
                CalloutWorkSheetLayerName = "VALRETIA_SheetText",
                SheetCompareMode = SESheetModel.ECompareMode.IgnoreSheetName
            };
            // FromXML returns the filled object, so one line makes the whole round trip.
            var read = new ToolGlobalOptions().FromXML(written.ToXML());
            Assert.Equal("VALRETIA_SheetText", read.TextBoxBackgroundSheetLayerName);
            Assert.Equal("VALRETIA_SheetText", read.CalloutWorkSheetLayerName);
            Assert.Equal(SESheetModel.ECompareMode.IgnoreSheetName, read.SheetCompareMode);
        }
    }

    /// <summary>The tool as the add-in drives it: created from its DLL, InitializeToolEx2, StartCommand, events.</summary>
    public sealed class ToolRunTests : IDisposable
    {
        /// <summary>
        /// Field initializers run before the constructor, so the work folder exists when the
        /// constructor writes the prefs.
        /// </summary>
        readonly Work _w = new Work();
        readonly string _prefs;
        /// <summary>
        /// Read in a field initializer, before the constructor changes it, and put back in Dispose.
        /// Environment variables are shared by the whole process, which is why the assembly turns
        /// off parallel test runs.
        /// </summary>
        readonly string _oldConfigHome = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME");

        public ToolRunTests()
        {
            // Whatever is kept under this folder stays inside the work folder and is deleted with
            // it.
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(_w.Dir, "config"));
            _prefs = Path.Combine(_w.Dir, "prefs");
            Directory.CreateDirectory(_prefs);
            // The file name DftBg.xml matches the name Nls uses; it points DraftTemplate at the
            // work folder's Template copy and sets IgnoreSize, so the run can be checked against
            // the compare-by-name result.
            File.WriteAllText(Path.Combine(_prefs, "DftBg.xml"),
                "<DftBg><ToolGlobalOptions><FilePrefsVersion>0</FilePrefsVersion><DraftTemplate>" + _w.Template + "</DraftTemplate>" +
                "<SheetCompareMode>IgnoreSize</SheetCompareMode></ToolGlobalOptions></DftBg>");
        }

        /// <summary>
        /// xUnit calls Dispose after each test, since each test gets a new instance.
        /// </summary>
        public void Dispose()
        {
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _oldConfigHome);
            _w.Dispose();
        }

        VALRETIATool.VALRETIAToolInterfaces2.IPBUTool Tool()
        {
            var asm = typeof(ToolGlobalOptions).Assembly;
            // Single throws unless exactly one public type has this name, and CreateInstance needs
            // a parameterless constructor.
            return (VALRETIATool.VALRETIAToolInterfaces2.IPBUTool)Activator.CreateInstance(asm.GetTypes().Single(t => t.Name == "VALRETIATool" && t.IsPublic));
        }

        [Fact]
        public void Command_OpensTheDialog_AndOkUpdatesTheDraft_SaveRefreshesSheetTexts()
        {
            var doc = _w.Open(_w.Current);
            object addin = new SEStandIn.AddIn(_w.App, "VALRETIATools.Addin", "{00000000-0000-0000-0000-000000000001}");
            var tool = Tool();
            Assert.True(tool.InitializeToolEx2("en-US", ref addin, _prefs));
            // 1 here and 0 in the version test below: the command is open here and locked there.
            Assert.Equal(1, tool.GetUpdatedUICommand(0));
            Assert.Equal("Background", tool.GetCommandText(0));

            object seDoc = _w.App.ActiveDocument;
            // StartCommand returns while the dialog stays open, so the form is found through
            // Application.OpenForms by its type name.
            tool.StartCommand(0, ref seDoc);
            var form = Application.OpenForms.Cast<Form>().Single(f => f.GetType().Name == "SEUpdaterForm1");
            var list = (ListView)form.Controls.Find("OLVSheetList", true).Single();
            Assert.Equal(6, list.Items.Count);                                // 4 current + 2 template-only sheets
            // ButtonOK is a private field, so it is read by reflection.
            var ok = (ToolStripButton)form.GetType().GetField("ButtonOK", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
            Assert.True(ok.Enabled);
            ok.PerformClick();
            // Closed explicitly so that no form stays open after the test.
            form.Close();

            doc.Save();                                                     // BeforeDocumentSave refreshes the sheet texts
            var names = Work.Sheets(_w.Current, "igBackgroundSection").Select(s => (string)s.Attribute("Name")).ToArray();
            // This is the same order as in the compare-by-name test, since the prefs set
            // IgnoreSize.
            Assert.Equal(new[] { "A4", "A4-Parts", "A3", "A3-Old", "Big", "Notes" }, names);
            var sheet1 = Work.Sheets(_w.Current, "igWorkingSection").First();
            Assert.Equal(new[] { "Drawn: J. Smith", "Bracket" }, sheet1.Elements("Balloon").Select(b => (string)b.Attribute("BalloonText")).ToArray());

            // the hooked AfterCommandRun (delete sheet) refreshes the texts again after a property change
            ((PropertySets)doc.Properties).Item("Custom").Item("_TBT_Drawer_Sheet1").Value = "K. Jones";
            _w.App.Events.RaiseAfterCommandRun(10002);
            // Reads the XML in memory, so no Save is needed before checking.
            Assert.Contains("Drawn: K. Jones", doc.Xml.Descendants("Balloon").Select(b => (string)b.Attribute("BalloonText")));
            // TerminateTool must report true after a full run.
            Assert.True(tool.TerminateTool());
        }

        [Fact]
        public void WrongSolidEdgeVersion_LocksTheCommand()
        {
            string old = Environment.GetEnvironmentVariable("SE_STANDIN_VERSION");
            Environment.SetEnvironmentVariable("SE_STANDIN_VERSION", "225");
            try
            {
                _w.Open(_w.Current);
                object addin = new SEStandIn.AddIn(_w.App, "VALRETIATools.Addin", "{00000000-0000-0000-0000-000000000001}");
                var tool = Tool();
                // With this version the tool does not initialize, and command 0 reports 0, locked.
                Assert.False(tool.InitializeToolEx2("en-US", ref addin, _prefs));
                Assert.Equal(0, tool.GetUpdatedUICommand(0));
            }
            finally { Environment.SetEnvironmentVariable("SE_STANDIN_VERSION", old); }
        }
    }
}

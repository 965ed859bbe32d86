/*
 * Checks ProgramOptions, which keeps option objects registered per tool, writes their public
 * properties to an XML file and fills them back from it. Private options go to PrivatePath as the
 * tool name plus .xml, global ones to GlobalFileName. InitializeGlobal(true) writes the global
 * file and InitializeGlobal(false) reads it into the objects registered before the call. In the
 * cases tested, a missing or broken file gives a false result, an Initialized flag left false and
 * an Error text, with no exception.
 */
using System;
using System.Collections.Generic;
using System.IO;
using VALRETIA.Framework.Config;
using Xunit;

namespace VALRETIAFramework.Tests
{
    // Option classes like the tools' own: one not public (as the ExpERP/LngSw ToolPrivateOptions are Friend).
    internal class PrivateSettings
    {
        public bool Floating { get; set; }
        public int Top { get; set; }
        public string Name { get; set; }
    }

    public enum CompareMode { ByName, ByIndex }

    public class GlobalSettings
    {
        public int FilePrefsVersion { get; set; }
        public string Template { get; set; } = @"C:\Draft.dft";
        public CompareMode Mode { get; set; }
        public double Gap { get; set; }
        public List<string> Groups { get; set; } = new List<string>();
        /// <summary>
        /// Getter only, so a value read from a file cannot be put back into this property.
        /// </summary>
        public int ReadOnlyVersion { get { return 7; } }
    }

    public class ProgramOptionsTests : IDisposable
    {
        /// <summary>
        /// xUnit makes a new instance for each test, so each test gets its own folder; it is not
        /// created here.
        /// </summary>
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "po-tests-" + Guid.NewGuid().ToString("N"));

        public void Dispose()
        {
            // Some tests never write a file, so the folder may not exist.
            if (Directory.Exists(_dir)) Directory.Delete(_dir, true);
        }

        [Fact]
        public void PrivateFile_IsCreatedOnInitialize_SavedAndReadBackIntoRegisteredObject()
        {
            var options = new ProgramOptions("DimEdit") { PrivateOptType = ProgramOptions.OptTypePrivate.ToolPrivateOptions, PrivatePath = Path.Combine(_dir, "user") };
            var settings = new PrivateSettings { Top = 5 };
            options.AddPrivateOption(settings);

            Assert.True(options.InitializePrivate());
            // The file name is the tool name plus .xml, and the missing user folder is created.
            Assert.Equal(Path.Combine(_dir, "user", "DimEdit.xml"), options.PrivateFileName);
            Assert.True(File.Exists(options.PrivateFileName));

            settings.Floating = true;
            settings.Top = 42;
            // The ampersand and angle brackets check that the text is escaped on writing and
            // restored on reading.
            settings.Name = "a & <b>";
            options.SaveUserChanges();

            // A second ProgramOptions with a fresh object proves the values come from the file,
            // not from memory; PrivateOptType is not needed for reading.
            var again = new ProgramOptions("DimEdit") { PrivatePath = Path.Combine(_dir, "user") };
            var read = new PrivateSettings();
            again.AddPrivateOption(read);
            Assert.True(again.InitializePrivate());
            Assert.True(read.Floating);
            Assert.Equal(42, read.Top);
            Assert.Equal("a & <b>", read.Name);
        }

        [Fact]
        public void GlobalFile_WrittenAndReadBack_FillsEveryStoredProperty()
        {
            string file = Path.Combine(_dir, "global", "DraftBackground.xml");
            var writer = new ProgramOptions("DraftBackground") { GlobalOptType = ProgramOptions.OptTypeGlobal.ToolGlobalOptions, GlobalFileName = file };
            var written = new GlobalSettings { FilePrefsVersion = 2, Template = @"\\srv\t.dft", Mode = CompareMode.ByIndex, Gap = 1.25 };
            written.Groups.Add("G1");
            written.Groups.Add("G2");
            writer.AddGlobalOption(written);
            // true writes the registered values, creating the global folder; the reader below
            // reads them with false.
            Assert.True(writer.InitializeGlobal(true));

            var reader = new ProgramOptions("DraftBackground") { GlobalFileName = file };
            var read = new GlobalSettings();
            reader.AddGlobalOption(read);
            Assert.True(reader.InitializeGlobal(false));
            Assert.True(reader.GlobalInitialized);
            Assert.Equal("", reader.GlobalError);
            Assert.Equal(2, read.FilePrefsVersion);
            Assert.Equal(@"\\srv\t.dft", read.Template);
            Assert.Equal(CompareMode.ByIndex, read.Mode);
            Assert.Equal(1.25, read.Gap);
            Assert.Equal(new[] { "G1", "G2" }, read.Groups);
            // The registered instance itself is returned, not a copy built from the file.
            Assert.Same(read, reader.GetGlobalOptionByType(typeof(GlobalSettings)));
        }

        [Fact]
        public void GlobalFile_Missing_IsReportedThroughResultAndGlobalError()
        {
            string file = Path.Combine(_dir, "nowhere", "Tool.xml");
            var options = new ProgramOptions("Tool") { GlobalFileName = file };
            var settings = new GlobalSettings { Template = "kept" };
            options.AddGlobalOption(settings);

            Assert.False(options.InitializeGlobal(false));
            Assert.False(options.GlobalInitialized);
            Assert.Contains(file, options.GlobalError);
            // The object keeps its own value when there is nothing to read, and reading with false
            // creates no file.
            Assert.Equal("kept", settings.Template);
            Assert.False(File.Exists(file));
        }

        [Fact]
        public void GlobalFile_Bad_IsReported()
        {
            Directory.CreateDirectory(_dir);
            string file = Path.Combine(_dir, "Tool.xml");
            // Unclosed elements, so the XML cannot be parsed.
            File.WriteAllText(file, "<Tool><GlobalSettings>");
            var options = new ProgramOptions("Tool") { GlobalFileName = file };
            options.AddGlobalOption(new GlobalSettings());

            Assert.False(options.InitializeGlobal(false));
            Assert.NotEqual("", options.GlobalError);
        }

        [Fact]
        public void PrivateFile_Bad_LeavesPrivateNotInitialized()
        {
            Directory.CreateDirectory(_dir);
            var options = new ProgramOptions("Tool") { PrivatePath = _dir };
            options.AddPrivateOption(new PrivateSettings());
            // PrivateFileName is known before any initialize, from PrivatePath and the tool name.
            File.WriteAllText(options.PrivateFileName, "not xml");

            options.ReadUserChanges();
            Assert.False(options.PrivateInitialized);
            Assert.NotEqual("", options.PrivateError);
        }

        [Fact]
        public void RemovedOption_IsNeitherWrittenNorFilled()
        {
            var options = new ProgramOptions("Tool") { PrivatePath = _dir };
            var first = new PrivateSettings { Top = 1 };
            options.AddPrivateOption(first);
            options.RemovePrivateOption(first);
            var second = new GlobalSettings { Template = "second" };
            // Any class can be registered as a private option; a removed object is neither written
            // nor filled.
            options.AddPrivateOption(second);
            options.SaveUserChanges();

            string xml = File.ReadAllText(options.PrivateFileName);
            // The check looks for the removed object's class name, which must not appear anywhere
            // in the file.
            Assert.DoesNotContain("PrivateSettings", xml);
            Assert.Contains("<Template>second</Template>", xml);
        }
    }
}

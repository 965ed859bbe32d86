// Stand-in for Solid Edge (not rebuilt): documents as XML files. Documents.Open reads a .dft .asm .par
// .psm file (XML, root element DraftDocument / AssemblyDocument / PartDocument / SheetMetalDocument),
// Save writes the same file back. Text before and after the root element is kept as it was, so an
// unchanged document is saved byte for byte as read (write empty elements as <X ... />).
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using FW = SolidEdgeFramework_VALRETIA;

namespace SEStandIn
{
    [System.Reflection.DefaultMember("Item")]
    public partial class Documents : FW.Documents
    {
        readonly Application _app;
        public Documents(Application app) { _app = app; OpenDocs = new List<Document>(); }
        /// <summary>The open documents, in opening order.</summary>
        public List<Document> OpenDocs { get; private set; }

        public int Count { get { return OpenDocs.Count; } }
        public object Application { get { return _app; } }

        /// <summary>1-based index, or the full path or name of an open document.</summary>
        public object Item(object Index)
        {
            if (Index is string)
            {
                string s = (string)Index;
                var d = OpenDocs.FirstOrDefault(x => string.Equals(x.FullName, Document.Norm(s), StringComparison.OrdinalIgnoreCase) || string.Equals(x.Name, s, StringComparison.OrdinalIgnoreCase));
                if (d == null) throw new ArgumentException("Document not open: " + s);
                return d;
            }
            return OpenDocs[Convert.ToInt32(Index) - 1];
        }

        /// <summary>Opens the XML document file; DocRelationAutoServer 8 opens it invisible (not activated).</summary>
        public object Open(string Filename, object DocRelationAutoServer = null, object AltPath = null, object RecognizeFeaturesIfPartTemplate = null, object RevisionRuleOption = null, object StopFileOpenIfRevisionRuleNotApplicable = null)
        {
            return OpenDocument(Filename, DocRelationAutoServer);
        }

        /// <summary>The open document of that full path, or null.</summary>
        internal Document Opened(string full) { return OpenDocs.FirstOrDefault(x => string.Equals(x.FullName, full, StringComparison.OrdinalIgnoreCase)); }

        public Document OpenDocument(string Filename, object DocRelationAutoServer = null)
        {
            string full = Document.Norm(Filename);
            var doc = Opened(full);
            if (doc == null)
            {
                doc = Document.Load(_app, full);
                OpenDocs.Add(doc);
                _app.Say("Opened " + full + " (" + doc.Type + ")");
            }
            bool invisible = DocRelationAutoServer != null && !(DocRelationAutoServer is bool) && (Convert.ToInt32(DocRelationAutoServer) & 8) != 0;
            if (!invisible) _app.Activate(doc);
            return doc;
        }

        /// <summary>New document by ProgID ("SolidEdge.DraftDocument", "SolidEdge.AssemblyDocument", "SolidEdge.PartDocument", "SolidEdge.SheetMetalDocument").</summary>
        public object Add(string ProgID = null, object TemplateDoc = null)
        {
            string p = (ProgID ?? "SolidEdge.PartDocument").ToLowerInvariant();
            string root = p.Contains("draft") ? "DraftDocument" : p.Contains("assembly") ? "AssemblyDocument" : p.Contains("sheetmetal") ? "SheetMetalDocument" : "PartDocument";
            XDocument x;
            string tpl = TemplateDoc as string;
            if (!string.IsNullOrEmpty(tpl) && File.Exists(tpl)) x = XDocument.Parse(File.ReadAllText(tpl), LoadOptions.PreserveWhitespace);
            else x = new XDocument(new XElement(root));
            var doc = Document.Create(_app, root, x, null);
            OpenDocs.Add(doc);
            _app.Activate(doc);
            return doc;
        }

        public void Close() { foreach (var d in OpenDocs.ToList()) d.Close(false); }
        public IEnumerator GetEnumerator() { return OpenDocs.ToList().GetEnumerator(); }

        internal void Closed(Document d)
        {
            OpenDocs.Remove(d);
            if (_app.ActiveDoc == d) _app.Activate(OpenDocs.LastOrDefault());
        }
    }

    /// <summary>Base of every document: the XML, its file, property sets, summary info, save and close.</summary>
    public partial class Document : XmlObject, FW.SolidEdgeDocument
    {
        protected Document(Application app, XDocument xdoc, string fullName) : base(null, xdoc.Root)
        {
            App = app; _fullName = fullName;
            Prolog = "<?xml version=\"1.0\" encoding=\"utf-8\"?>\n"; Epilog = "\n";
            WindowObject = new Window(this);
        }

        public Application App { get; private set; }
        public string Prolog { get; set; }
        public string Epilog { get; set; }
        public Window WindowObject { get; private set; }
        string _fullName;

        internal static string Norm(string path)
        {
            if (string.IsNullOrEmpty(path)) return path;
            return System.IO.Path.GetFullPath(path.Replace('\\', System.IO.Path.DirectorySeparatorChar));
        }

        public static Document Load(Application app, string full)
        {
            if (!File.Exists(full)) throw new FileNotFoundException("Solid Edge stand-in: file not found", full);
            string text = File.ReadAllText(full);
            var x = XDocument.Parse(text, LoadOptions.PreserveWhitespace);
            string root = x.Root.Name.LocalName;
            var doc = Create(app, root, x, full);
            int start = text.IndexOf("<" + root, StringComparison.Ordinal);
            while (start > 0 && text.LastIndexOf("<!--", start, StringComparison.Ordinal) > text.LastIndexOf("-->", start, StringComparison.Ordinal)) start = text.IndexOf("<" + root, start + 1, StringComparison.Ordinal);
            doc.Prolog = start > 0 ? text.Substring(0, start) : "";
            int end = text.LastIndexOf('>');
            doc.Epilog = end >= 0 ? text.Substring(end + 1) : "";
            doc.Dirty = false;
            return doc;
        }

        public static Document Create(Application app, string root, XDocument x, string full)
        {
            switch (root)
            {
                case "DraftDocument": return new DraftDocument(app, x, full);
                case "AssemblyDocument": return new AssemblyDocument(app, x, full);
                case "SheetMetalDocument": return new SheetMetalDocument(app, x, full);
                case "PartDocument": return new PartDocument(app, x, full);
                default: throw new InvalidDataException("Solid Edge stand-in: unknown document root element <" + root + "> in " + full);
            }
        }

        /// <summary>File names a document file refers to (occurrences, model links), for FindWhereUsedDocuments.</summary>
        public static IEnumerable<string> ReferencedFiles(string file)
        {
            var x = XDocument.Load(file);
            return x.Descendants().Where(e => e.Name.LocalName == "Occurrence" || e.Name.LocalName == "ModelLink")
                .Select(e => (string)e.Attribute("OccurrenceFileName") ?? (string)e.Attribute("FileName")).Where(s => s != null);
        }

        /// <summary>Resolves a file name written in the document relative to its folder.</summary>
        public string Resolve(string file)
        {
            if (string.IsNullOrEmpty(file)) return file;
            file = file.Replace('\\', System.IO.Path.DirectorySeparatorChar);
            if (System.IO.Path.IsPathRooted(file) || _fullName == null) return Norm(file);
            return Norm(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(_fullName), file));
        }

        /// <summary>Another document this one refers to: the open one, else loaded (not activated, not in Documents).</summary>
        public Document ReferencedDocument(string file)
        {
            string full = Resolve(file);
            var d = App.DocumentsList.Opened(full);
            if (d != null) return d;
            Document cached;
            if (!App.Loaded.TryGetValue(full, out cached)) { cached = Load(App, full); App.Loaded[full] = cached; }
            return cached;
        }

        public virtual string EnvironmentName { get { return "Application"; } }
        public string Name { get { return _fullName == null ? Xml.Name.LocalName : System.IO.Path.GetFileName(_fullName); } }
        public string FullName { get { return _fullName ?? ""; } }
        public string Path { get { return _fullName == null ? "" : System.IO.Path.GetDirectoryName(_fullName); } }
        public virtual FW.DocumentTypeConstants Type { get { return FW.DocumentTypeConstants.igUnknownDocument; } }
        public FW.Application Application { get { return App; } }
        public object Parent { get { return App; } }
        public override string ItemName { get { return Name; } }
        public bool Dirty { get; set; }
        public bool ReadOnly { get { return _fullName != null && (File.GetAttributes(_fullName) & FileAttributes.ReadOnly) != 0; } }
        public FW.DocumentStatus Status
        {
            get { return GetE("Status", FW.DocumentStatus.igStatusAvailable); }
            set { Set("Status", value.ToString()); }
        }

        // ---------------------------------------------------------- properties
        /// <summary>The &lt;PropertySets&gt; element (made on first write).</summary>
        public XElement PropertySetsXml(bool create)
        {
            var e = Xml.Element("PropertySets");
            if (e == null && create) { e = new XElement("PropertySets"); Xml.AddFirst(e); }
            return e;
        }
        PropertySets _sets;
        public PropertySets PropertySetList { get { return _sets ?? (_sets = new PropertySets(this)); } }
        public object Properties { get { return PropertySetList; } }
        public object SummaryInfo { get { return new SummaryInfo(this); } }

        public object GetPropertyValue(string set, string name)
        {
            var s = PropertySetList.Find(set, false);
            var p = s == null ? null : s.Find(name);
            return p == null ? null : p.Value;
        }
        public void SetPropertyValue(string set, string name, object value)
        {
            var s = PropertySetList.Find(set, true);
            var p = s.Find(name);
            if (p == null) s.Add(name, value); else p.Value = value;
        }

        public object DimensionStyles { get { return new DimensionStyles(this); } }
        public object Windows { get { return new ObjectList<Window>(() => new[] { WindowObject }); } }

        // ---------------------------------------------------------- save / close
        public void Save()
        {
            if (_fullName == null) throw new InvalidOperationException("Solid Edge stand-in: a new document needs SaveAs");
            SaveAs(_fullName);
        }

        public void SaveAs(string NewName, object ReplaceExistingFile = null, object UseDefaultTemplate = null, object LinkedDocument = null, object Password = null, object WriteReservation = null, object ReadOnlyRecommended = null, object UpdateLinkedDocuments = null, object CreateBackup = null, object Modified = null)
        {
            App.Events.RaiseBeforeDocumentSave(this);
            string full = Norm(NewName);
            File.WriteAllText(full, Prolog + Xml.ToString(SaveOptions.DisableFormatting) + Epilog, new UTF8Encoding(false));
            _fullName = full;
            Dirty = false;
            App.Say("Saved " + full);
            App.Events.RaiseAfterDocumentSave(this);
        }

        public void Close(object SaveChanges = null, object SaveAsFileName = null, object RouteWorkbook = null)
        {
            if (SaveChanges is bool && (bool)SaveChanges)
            {
                if (SaveAsFileName is string && ((string)SaveAsFileName).Length > 0) SaveAs((string)SaveAsFileName); else Save();
            }
            App.Say("Closed " + FullName);
            App.DocumentsList.Closed(this);
        }

        public void Activate() { if (!App.DocumentsList.OpenDocs.Contains(this)) App.DocumentsList.OpenDocs.Add(this); App.Activate(this); }

        public void GetGlobalParameter(object Parameter, ref object Value)
        {
            Value = GetPropertyValue("GlobalParameters", Convert.ToString(Parameter, Settings.Inv));
        }

        /// <summary>The elements of the document a person can pick (the host lists them): here the root's children but the property sets.</summary>
        public virtual IEnumerable<XmlObject> Elements() { return Xml.Elements().Where(e => e.Name.LocalName != "PropertySets").Select(e => For(this, e)); }
    }

    public partial class Application
    {
        /// <summary>Documents loaded as references (occurrences, model links) but not opened.</summary>
        public readonly Dictionary<string, Document> Loaded = new Dictionary<string, Document>(StringComparer.OrdinalIgnoreCase);
    }

    // ---------------------------------------------------------- property sets
    /// <summary>&lt;PropertySets&gt;&lt;PropertySet Name="Custom"&gt;&lt;Property Name="x" Value="y" /&gt;...</summary>
    public partial class PropertySets : ObjectList<FW.Properties>, FW.PropertySets
    {
        readonly Document _doc;
        public PropertySets(Document doc) : base(() => All(doc)) { _doc = doc; }
        static IEnumerable<FW.Properties> All(Document doc)
        {
            var e = doc.PropertySetsXml(false);
            return e == null ? Enumerable.Empty<FW.Properties>() : e.Elements("PropertySet").Select(x => (FW.Properties)XmlObject.Wrap(x, () => new Properties(doc, x)));
        }
        /// <summary>Item by name makes a missing standard set (Custom, SummaryInformation ...) on demand.</summary>
        public new FW.Properties Item(object Index)
        {
            if (Index is string) return Find((string)Index, true);
            return base.Item(Index);
        }
        public Properties Find(string name, bool create)
        {
            var root = _doc.PropertySetsXml(create);
            if (root == null) return null;
            var x = root.Elements("PropertySet").FirstOrDefault(e => string.Equals((string)e.Attribute("Name"), name, StringComparison.OrdinalIgnoreCase));
            if (x == null)
            {
                if (!create) return null;
                x = new XElement("PropertySet", new XAttribute("Name", name));
                root.Add(x);
                _doc.Dirty = true;
            }
            return XmlObject.Wrap(x, () => new Properties(_doc, x));
        }
        /// <summary>
        /// Does nothing in this stub, because property edits already sit in the document XML and
        /// reach the file only when the document is saved; in Solid Edge this call commits the
        /// property changes to the document.
        /// </summary>
        public void Save() { }
    }

    public partial class Properties : XmlObject, FW.Properties
    {
        public Properties(Document doc, XElement xml) : base(doc, xml) { }
        public string Name { get { return Get("Name"); } }
        IEnumerable<Property> All() { return Children<Property>("Property"); }
        public int Count { get { return All().Count(); } }
        public FW.Property Item(object Index)
        {
            return new ObjectList<Property>(All).Item(Index);
        }
        public Property Find(string name) { return All().FirstOrDefault(p => string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase)); }
        public FW.Property Add(object Name, object Value)
        {
            var x = new XElement("Property", new XAttribute("Name", Convert.ToString(Name)));
            Xml.Add(x);
            var p = (Property)For(OwnerDocument, x);
            p.Value = Value;
            OwnerDocument.Dirty = true;
            return p;
        }
        public void Save() { }
        public IEnumerator GetEnumerator() { return All().ToList().GetEnumerator(); }
    }

    /// <summary>&lt;Property Name="..." Value="..." Type="string|int|double|bool|date" /&gt;</summary>
    public partial class Property : XmlObject, FW.Property
    {
        public Property(Document doc, XElement xml) : base(doc, xml) { }
        public string Name { get { return Get("Name"); } }
        public object Value
        {
            get
            {
                string v = Get("Value"); string t = Get("Type", "string").ToLowerInvariant();
                try
                {
                    switch (t)
                    {
                        case "int": return int.Parse(v, Settings.Inv);
                        case "double": return double.Parse(v, Settings.Inv);
                        case "bool": return bool.Parse(v);
                        case "date": return DateTime.Parse(v, Settings.Inv);
                        default: return v;
                    }
                }
                catch (FormatException) { return v; }
            }
            set
            {
                if (value is int) Set("Type", "int");
                else if (value is double) Set("Type", "double");
                else if (value is bool) Set("Type", "bool");
                else if (value is DateTime) Set("Type", "date");
                Set("Value", value is DateTime ? ((DateTime)value).ToString("s", Settings.Inv) : value);
            }
        }
        public int Type { get { var v = Value; return v is int ? 3 : v is double ? 5 : v is bool ? 11 : v is DateTime ? 7 : 8; } }
        public void Delete() { Xml.Remove(); OwnerDocument.Dirty = true; }
    }

    /// <summary>Summary info: SummaryInformation (Title, Subject, Author, Keywords, Comments, Last Author) and
    /// ProjectInformation (Document Number, Revision, Project Name) property sets.</summary>
    public partial class SummaryInfo : FW.SummaryInfo
    {
        readonly Document _d;
        public SummaryInfo(Document d) { _d = d; }
        string G(string set, string n) { return Convert.ToString(_d.GetPropertyValue(set, n) ?? ""); }
        public string Title { get { return G("SummaryInformation", "Title"); } set { _d.SetPropertyValue("SummaryInformation", "Title", value); } }
        public string Subject { get { return G("SummaryInformation", "Subject"); } set { _d.SetPropertyValue("SummaryInformation", "Subject", value); } }
        public string Author { get { return G("SummaryInformation", "Author"); } set { _d.SetPropertyValue("SummaryInformation", "Author", value); } }
        public string Keywords { get { return G("SummaryInformation", "Keywords"); } set { _d.SetPropertyValue("SummaryInformation", "Keywords", value); } }
        public string Comments { get { return G("SummaryInformation", "Comments"); } set { _d.SetPropertyValue("SummaryInformation", "Comments", value); } }
        public string LastSavedBy { get { return G("SummaryInformation", "Last Author"); } }
        public string DocumentNumber { get { return G("ProjectInformation", "Document Number"); } set { _d.SetPropertyValue("ProjectInformation", "Document Number", value); } }
        public string RevisionNumber { get { return G("ProjectInformation", "Revision"); } set { _d.SetPropertyValue("ProjectInformation", "Revision", value); } }
        public string ProjectName { get { return G("ProjectInformation", "Project Name"); } set { _d.SetPropertyValue("ProjectInformation", "Project Name", value); } }
    }

    // ---------------------------------------------------------- window, select set, variables
    public partial class Window : FW.Window
    {
        readonly Document _doc;
        public Window(Document doc) { _doc = doc; SelectSetList = new SelectSet(); }
        public SelectSet SelectSetList { get; private set; }
        public string Caption { get { return _doc.Name; } }
        public object SelectSet { get { return SelectSetList; } }
        public bool ShowDimensions { get; set; }
        public int hWnd { get { return _doc.App.hWnd; } }
        public object Document { get { return _doc; } }
    }

    [System.Reflection.DefaultMember("Item")]
    public partial class SelectSet : FW.SelectSet
    {
        public readonly List<object> Items = new List<object>();
        public int Count { get { return Items.Count; } }
        public object Item(object Index) { return Items[Convert.ToInt32(Index) - 1]; }
        public void Add(object Dispatch) { if (!Items.Contains(Dispatch)) Items.Add(Dispatch); }
        public void Remove(object Index) { Items.RemoveAt(Convert.ToInt32(Index) - 1); }
        /// <summary>A pick selects just that element.</summary>
        public void Select(object o) { Items.Clear(); if (o != null) Items.Add(o); }
        public IEnumerator GetEnumerator() { return Items.ToList().GetEnumerator(); }
    }
}

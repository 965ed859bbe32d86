// Stand-in for Solid Edge (not rebuilt): the in-memory draft document (.dft, XML).
//   <DraftDocument>
//     <PropertySets>...</PropertySets>
//     <ModelLinks><ModelLink FileName="Bracket.asm" /></ModelLinks>
//     <Section Type="igWorkingSection">
//       <Sheet Name="Sheet1" Key="S1" Background="A4-Frame" SheetSizeOption="igIsoA4Wide" PaperUnits="igUnitMillimeters" SheetWidth="0.297" SheetHeight="0.21">
//         <Layer Name="EN" Show="true" Locatable="true" />
//         <TextBox Name="Text1" Layer="EN" Text="..." X="0.1" Y="0.05" Z="0" Width="0.05" Height="0.01" />
//         <Balloon Name="Balloon1" BalloonText="1" X=".." Y=".." />  <Dimension Name="D1" Value="0.05" X=".." Y=".." />
//         <DrawingView Name="View1" ModelLink="1" />
//         <Group UserDefinedName="G1"><TextBox .../></Group>  <BlockOccurrence Name="Title" Block="TitleBlock"><TextBox .../></BlockOccurrence>
//       </Sheet>
//     </Section>
//     <Section Type="igBackgroundSection"><Sheet Name="A4-Frame" ... /></Section>
//   </DraftDocument>
// An element <X> is served by class SEStandIn.X (constructor (Document, XElement)), see XmlObject.For.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using FW = SolidEdgeFramework_VALRETIA;
using D = SolidEdgeDraft_VALRETIA;
using FS = SolidEdgeFrameworkSupport_VALRETIA;

namespace SEStandIn
{
    public partial class XmlObject
    {
        /// <summary>The model object of element &lt;X&gt;: class SEStandIn.X with a (Document, XElement) constructor, else a plain XmlObject.</summary>
        public static XmlObject For(Document doc, XElement e)
        {
            return Wrap(e, () =>
            {
                var t = typeof(XmlObject).Assembly.GetType("SEStandIn." + e.Name.LocalName, false);
                var ctor = t != null && typeof(XmlObject).IsAssignableFrom(t) ? t.GetConstructor(new[] { typeof(Document), typeof(XElement) }) : null;
                return ctor != null ? (XmlObject)ctor.Invoke(new object[] { doc, e }) : new XmlObject(doc, e);
            });
        }

        /// <summary>A new child element &lt;kind Name="kind + number"&gt; (numbered over all below), as its model object.</summary>
        public XmlObject AddNumbered(string kind)
        {
            var x = new XElement(kind, new XAttribute("Name", kind + (Xml.Descendants(kind).Count() + 1)));
            Xml.Add(x);
            return For(OwnerDocument, x);
        }

        /// <summary>Model objects of the child elements named name.</summary>
        public IEnumerable<T> Children<T>(string name) where T : class
        {
            return Xml.Elements(name).Select(x => For(OwnerDocument, x) as T).Where(o => o != null);
        }

        /// <summary>The model object of the parent element (Sheet, Group, BlockOccurrence ...).</summary>
        public object ParentObject { get { return Xml.Parent == null ? null : (object)For(OwnerDocument, Xml.Parent); } }

        /// <summary>The sheet this element lies on (or null).</summary>
        public Sheet OnSheet { get { var e = Xml.AncestorsAndSelf("Sheet").FirstOrDefault(); return e == null ? null : (Sheet)For(OwnerDocument, e); } }

        public double X { get { return GetD("X"); } }
        public double Y { get { return GetD("Y"); } }
        public double Z { get { return GetD("Z"); } }
    }

    public partial class DraftDocument : Document, D.DraftDocument
    {
        public DraftDocument(Application app, XDocument x, string full) : base(app, x, full) { }

        public override FW.DocumentTypeConstants Type { get { return FW.DocumentTypeConstants.igDraftDocument; } }
        public override string EnvironmentName { get { return "Detail"; } }

        public Section SectionOf(D.SheetSectionTypeConstants type)
        {
            var e = Xml.Elements("Section").FirstOrDefault(s => (string)s.Attribute("Type") == type.ToString());
            if (e == null) e = new XElement("Section", new XAttribute("Type", type.ToString()));   // attached when a sheet is added
            return (Section)For(this, e);
        }
        public IEnumerable<Sheet> AllSheets { get { return Xml.Elements("Section").SelectMany(s => s.Elements("Sheet")).Select(x => (Sheet)For(this, x)); } }

        public D.Sheets Sheets { get { return new Sheets(this); } }
        public D.Sections Sections { get { return new Sections(this); } }

        Sheet _active;
        public D.Sheet ActiveSheet
        {
            get
            {
                if (_active != null && _active.Xml.Parent != null) return _active;
                string n = Get("ActiveSheet", null);
                var work = SectionOf(D.SheetSectionTypeConstants.igWorkingSection).SheetList;
                return work.FirstOrDefault(s => n != null && s.Name == n) ?? work.FirstOrDefault() ?? AllSheets.FirstOrDefault();
            }
        }
        public void ActivateSheet(Sheet s) { _active = s; }
        public D.ModelLinks ModelLinks { get { return new ModelLinks(this); } }
        /// <summary>Layers of the active sheet.</summary>
        public object Layers { get { var s = ActiveSheet as Sheet; return s == null ? null : s.Layers; } }

        /// <summary>Pickable elements: what lies on the active sheet (text boxes, balloons, dimensions, views, groups, blocks ...).</summary>
        public override IEnumerable<XmlObject> Elements()
        {
            var s = ActiveSheet as Sheet;
            if (s == null) return Enumerable.Empty<XmlObject>();
            return s.Xml.Descendants().Where(e => e.Name.LocalName != "Layer" && e.Name.LocalName != "DimStyle").Select(e => For(this, e));
        }
    }

    [System.Reflection.DefaultMember("Item")]
    public partial class Sections : ObjectList<D.Section>, D.Sections
    {
        readonly DraftDocument _d;
        public Sections(DraftDocument d) : base(() => d.Xml.Elements("Section").Select(x => (D.Section)XmlObject.For(d, x))) { _d = d; }
        public D.Section WorkingSection { get { return _d.SectionOf(D.SheetSectionTypeConstants.igWorkingSection); } }
        public D.Section BackgroundSection { get { return _d.SectionOf(D.SheetSectionTypeConstants.igBackgroundSection); } }
    }

    public partial class Section : XmlObject, D.Section
    {
        public Section(Document doc, XElement xml) : base(doc, xml) { }
        public D.SheetSectionTypeConstants Type { get { return GetE("Type", D.SheetSectionTypeConstants.igWorkingSection); } }
        public List<Sheet> SheetList { get { return Children<Sheet>("Sheet").ToList(); } }
        public D.SectionSheets Sheets { get { return new SectionSheets(this); } }
        public override string ItemName { get { return Type.ToString(); } }
        internal void Attach() { if (Xml.Parent == null) { OwnerDocument.Xml.Add(Xml); OwnerDocument.Dirty = true; } }
    }

    [System.Reflection.DefaultMember("Item")]
    public partial class SectionSheets : ObjectList<D.Sheet>, D.SectionSheets
    {
        public SectionSheets(Section s) : base(() => s.SheetList.Cast<D.Sheet>()) { }
    }

    [System.Reflection.DefaultMember("Item")]
    public partial class Sheets : ObjectList<D.Sheet>, D.Sheets
    {
        readonly DraftDocument _d;
        public Sheets(DraftDocument d) : base(() => d.AllSheets.Cast<D.Sheet>()) { _d = d; }

        public D.Sheet Add(object SheetType = null)
        {
            var type = SheetType == null ? D.SheetSectionTypeConstants.igWorkingSection : (D.SheetSectionTypeConstants)Convert.ToInt32(SheetType);
            int n = _d.AllSheets.Count() + 1;
            return AddSheet("Sheet" + n, type, null, null);
        }

        public D.Sheet AddSheet(string Name, D.SheetSectionTypeConstants SectionType, D.Sheet SheetToInsertBefore, D.Sheet SheetToInsertAfter)
        {
            var sec = _d.SectionOf(SectionType);
            sec.Attach();
            var x = new XElement("Sheet", new XAttribute("Name", Name), new XAttribute("Key", Sheet.NewKey()));
            var before = SheetToInsertBefore as Sheet; var after = SheetToInsertAfter as Sheet;
            if (before != null && before.Xml.Parent == sec.Xml) before.Xml.AddBeforeSelf(x);
            else if (after != null && after.Xml.Parent == sec.Xml) after.Xml.AddAfterSelf(x);
            else sec.Xml.Add(x);
            _d.Dirty = true;
            return (Sheet)XmlObject.For(_d, x);
        }
    }

    public partial class Sheet : XmlObject, D.Sheet, D.SheetSetup
    {
        public Sheet(Document doc, XElement xml) : base(doc, xml) { }
        DraftDocument Draft { get { return (DraftDocument)OwnerDocument; } }

        string _key;
        /// <summary>Attribute Key, else a key made once for this run (not written).</summary>
        public string Key { get { return Get("Key", null) ?? (_key ?? (_key = NewKey())); } }
        internal static string NewKey() { return "K" + Guid.NewGuid().ToString("N").Substring(0, 8); }
        public string Name { get { return Get("Name"); } set { KeepBackgroundReferences(value); Set("Name", value); } } // (DraftBackground.cs)
        public int Index { get { return Draft.AllSheets.ToList().IndexOf(this) + 1; } }
        public D.SheetSectionTypeConstants SectionType
        {
            get { var s = Xml.Parent; return s == null ? D.SheetSectionTypeConstants.igUnknownSection : ((Section)For(OwnerDocument, s)).Type; }
        }
        public D.SheetSetup SheetSetup { get { return this; } }
        public D.Section Section { get { return Xml.Parent == null ? null : (Section)For(OwnerDocument, Xml.Parent); } }

        /// <summary>A working sheet's background: the background-section sheet named by attribute Background.</summary>
        public D.Sheet Background
        {
            get
            {
                string n = Get("Background", null);
                if (n == null) return null;
                return Draft.SectionOf(D.SheetSectionTypeConstants.igBackgroundSection).SheetList.FirstOrDefault(s => s.Name == n);
            }
            set { Set("Background", value == null ? null : value.Name); }
        }
        public bool BackgroundVisible { get { return GetB("BackgroundVisible", true); } set { Set("BackgroundVisible", value); } }

        // SheetSetup (the sheet element carries the size)
        public double SheetWidth { get { return GetD("SheetWidth", 0.297); } set { Set("SheetWidth", value); } }
        public double SheetHeight { get { return GetD("SheetHeight", 0.21); } set { Set("SheetHeight", value); } }
        public D.PaperUnitConstants PaperUnits { get { return GetE("PaperUnits", D.PaperUnitConstants.igUnitMillimeters); } }
        public D.PaperSizeConstants SheetSizeOption
        {
            get { return GetE("SheetSizeOption", D.PaperSizeConstants.igIsoA4Wide); }
            set { Set("SheetSizeOption", value.ToString()); }
        }

        /// <summary>Takes over the content and size of background sheet BackgroundSheetName of the draft file DraftFileName.</summary>
        public void ReplaceBackgroundEx(string DraftFileName, string BackgroundSheetName, bool bReplaceBlocksOfSameName)
        {
            // bReplaceBlocksOfSameName is not used in this stub: every child element of this sheet
            // is replaced by a copy of the source sheet's children, whatever the flag says. In
            // Solid Edge the flag decides whether blocks of the same name are replaced.
            var tpl = Document.Load(Draft.App, Document.Norm(DraftFileName)) as DraftDocument;
            if (tpl == null) throw new InvalidDataException("Not a draft: " + DraftFileName);
            var src = tpl.SectionOf(D.SheetSectionTypeConstants.igBackgroundSection).SheetList.FirstOrDefault(s => s.Name == BackgroundSheetName);
            if (src == null) throw new ArgumentException("Background sheet " + BackgroundSheetName + " not found in " + DraftFileName);
            foreach (var a in new[] { "SheetSizeOption", "PaperUnits", "SheetWidth", "SheetHeight" })
            {
                var v = src.Xml.Attribute(a);
                if (v != null) Set(a, v.Value);
            }
            Xml.Elements().Remove();
            foreach (var e in src.Xml.Elements()) Xml.Add(new XElement(e));
            Draft.Dirty = true;
            Draft.App.Say("ReplaceBackgroundEx: sheet " + Name + " <- " + BackgroundSheetName + " of " + DraftFileName);
        }

        public D.DrawingViews DrawingViews { get { return new DrawingViews(this); } }
        public D.BlockOccurrences BlockOccurrences { get { return new BlockOccurrences(this); } }
        public object TextBoxes { get { return new TextBoxes(this); } }
        public object Balloons { get { return new Balloons(this); } }
        public object Groups { get { return new Groups(this); } }
        public object Dimensions { get { return new Dimensions(this); } }
        public FW.Layers Layers { get { return new Layers(this); } }
        public object Parent { get { return OwnerDocument; } }
        public void Activate() { Draft.ActivateSheet(this); }
        public void Delete() { Xml.Remove(); OwnerDocument.Dirty = true; }
    }

    public partial class DrawingViews : ObjectList<D.DrawingView>, D.DrawingViews
    {
        public DrawingViews(Sheet s) : base(() => s.Children<D.DrawingView>("DrawingView")) { }
    }

    /// <summary>&lt;DrawingView Name="" ModelLink="1 or file name" Caption="" /&gt;</summary>
    public partial class DrawingView : XmlObject, D.DrawingView
    {
        public DrawingView(Document doc, XElement xml) : base(doc, xml) { }
        public string Name { get { return Get("Name"); } set { Set("Name", value); } }
        public string Caption { get { return Get("Caption"); } set { Set("Caption", value); } }
        public D.ModelLink ModelLink
        {
            get
            {
                string m = Get("ModelLink", null);
                if (m == null) return null;
                var links = new ModelLinks((DraftDocument)OwnerDocument);
                int i;
                if (int.TryParse(m, out i)) return links.Item(i);
                return links.Cast<ModelLink>().FirstOrDefault(l => string.Equals(Path.GetFileName(l.FileName), Path.GetFileName(m), StringComparison.OrdinalIgnoreCase));
            }
        }
        public object Parent { get { return ParentObject; } }
    }

    public partial class ModelLinks : ObjectList<D.ModelLink>, D.ModelLinks
    {
        public ModelLinks(DraftDocument d) : base(() => d.Xml.Elements("ModelLinks").Elements("ModelLink").Select(x => (D.ModelLink)XmlObject.For(d, x))) { }
    }

    /// <summary>&lt;ModelLink FileName="Bracket.asm" /&gt; (relative to the draft's folder).</summary>
    public partial class ModelLink : XmlObject, D.ModelLink
    {
        public ModelLink(Document doc, XElement xml) : base(doc, xml) { }
        public string FileName { get { return OwnerDocument.Resolve(Get("FileName")); } }
        public D.ModelLinkTypeConstants ModelType
        {
            get
            {
                switch (Path.GetExtension(FileName).ToLowerInvariant())
                {
                    case ".asm": return D.ModelLinkTypeConstants.igAssemblyModel;
                    case ".psm": return D.ModelLinkTypeConstants.igSheetMetalModel;
                    default: return D.ModelLinkTypeConstants.igPartModel;
                }
            }
        }
        public object ModelDocument { get { return OwnerDocument.ReferencedDocument(Get("FileName")); } }
    }

    public partial class BlockOccurrences : ObjectList<D.BlockOccurrence>, D.BlockOccurrences
    {
        public BlockOccurrences(Sheet s) : base(() => s.Children<D.BlockOccurrence>("BlockOccurrence")) { }
    }

    /// <summary>&lt;BlockOccurrence Name="" Block="block name" X="" Y=""&gt; text boxes and balloons of its view &lt;/BlockOccurrence&gt;</summary>
    public partial class BlockOccurrence : XmlObject, D.BlockOccurrence, D.Block, D.BlockView
    {
        public BlockOccurrence(Document doc, XElement xml) : base(doc, xml) { }
        public string Name { get { return Get("Name"); } }
        public object Parent { get { return ParentObject; } }
        public D.Block Block { get { return new BlockRef(Get("Block", Name)); } }
        public D.BlockView BlockView { get { return this; } }
        /// <summary>Block view coordinates are relative to the occurrence's X, Y.</summary>
        public void BlockViewToOccurrence(double x, double y, ref double ox, ref double oy) { ox = x + X; oy = y + Y; }
        public FS.TextBoxes TextBoxes { get { return new TextBoxes(this); } }
        public FS.Balloons Balloons { get { return new Balloons(this); } }
        string D.Block.Name { get { return Get("Block", Name); } }
    }

    public partial class BlockRef : D.Block
    {
        public BlockRef(string name) { Name = name; }
        public string Name { get; private set; }
    }

    // ------------------------------------------------------------------ layers
    public partial class Layers : ObjectList<FW.Layer>, FW.Layers
    {
        readonly XmlObject _owner;
        public Layers(XmlObject owner) : base(() => owner.Children<FW.Layer>("Layer")) { _owner = owner; }
        public FW.Layer Add(string Name)
        {
            var x = new XElement("Layer", new XAttribute("Name", Name));
            var last = _owner.Xml.Elements("Layer").LastOrDefault();
            if (last != null) last.AddAfterSelf(x); else _owner.Xml.AddFirst(x);
            _owner.OwnerDocument.Dirty = true;
            return (FW.Layer)XmlObject.For(_owner.OwnerDocument, x);
        }
        /// <summary>Null when there is no such layer.</summary>
        public FW.Layer LookupByName(string Name) { return _owner.Children<Layer>("Layer").FirstOrDefault(l => l.Name == Name); }
    }

    /// <summary>&lt;Layer Name="EN" Show="true" Locatable="true" /&gt;</summary>
    public partial class Layer : XmlObject, FW.Layer
    {
        public Layer(Document doc, XElement xml) : base(doc, xml) { }
        public string Name { get { return Get("Name"); } set { Set("Name", value); } }
        public bool Show { get { return GetB("Show", true); } set { Set("Show", value); } }
        public bool Locatable { get { return GetB("Locatable", true); } set { Set("Locatable", value); } }
        public bool IsEmpty { get { var s = OnSheet; return s == null || !s.Xml.Descendants().Any(e => (string)e.Attribute("Layer") == Name); } }
        /// <summary>
        /// Has an empty body in this stub, so no layer becomes active; in Solid Edge it makes this
        /// layer the active one.
        /// </summary>
        public void Activate() { }
        public void Delete() { Xml.Remove(); OwnerDocument.Dirty = true; }
        /// <summary>
        /// The Sheet argument is ignored in this stub: the layer's own Show attribute changes, so
        /// the layer is hidden or shown on its sheet as a whole. In Solid Edge the change applies
        /// only in the context of the given sheet.
        /// </summary>
        public void HideInContext(object Sheet) { Show = false; }
        public void ShowInContext(object Sheet) { Show = true; }
    }

    // ------------------------------------------------------------------ 2D annotations
    public partial class TextBoxes : ObjectList<FS.TextBox>, FS.TextBoxes
    {
        readonly XmlObject _owner;
        public TextBoxes(XmlObject owner) : base(() => owner.Children<FS.TextBox>("TextBox")) { _owner = owner; }
        public FS.TextBox AddByTwoPoints(double x1, double y1, double z1, double x2, double y2, double z2)
        {
            var t = (TextBox)_owner.AddNumbered("TextBox");
            t.SetOrigin(Math.Min(x1, x2), Math.Max(y1, y2), z1);
            t.Width = Math.Abs(x2 - x1); t.Height = Math.Abs(y2 - y1);
            return t;
        }
    }

    /// <summary>&lt;TextBox Name="" Layer="" Text="" X="" Y="" Z="" Width="" Height="" /&gt;</summary>
    public partial class TextBox : XmlObject, FS.TextBox
    {
        public TextBox(Document doc, XElement xml) : base(doc, xml) { }
        public object Parent { get { return ParentObject; } }
        public string Layer { get { return Get("Layer"); } set { Set("Layer", value); } }
        public string Text { get { return Get("Text"); } set { Set("Text", value); } }
        public double Width { get { return GetD("Width"); } set { Set("Width", value); } }
        public double Height { get { return GetD("Height"); } set { Set("Height", value); } }
        public string get_Name(object opt = null) { return Get("Name"); }
        public string Name { get { return Get("Name"); } }
        public void GetOrigin(out double x, out double y, out double z) { x = X; y = Y; z = Z; }
        public void SetOrigin(double x, double y, double z) { Set("X", x); Set("Y", y); Set("Z", z); }
        public void Delete() { Xml.Remove(); OwnerDocument.Dirty = true; }
        public override string Describe() { return "TextBox " + Get("Name") + " '" + Text + "'"; }
    }

    public partial class Balloons : ObjectList<FS.Balloon>, FS.Balloons
    {
        readonly XmlObject _owner;
        public Balloons(XmlObject owner) : base(() => owner.Children<FS.Balloon>("Balloon")) { _owner = owner; }
        public FS.Balloon Add(double x, double y, double z)
        {
            var b = (Balloon)_owner.AddNumbered("Balloon");
            b.SetKeyPoint(0, x, y, z);
            return b;
        }
    }

    /// <summary>&lt;Balloon Name="" Layer="" BalloonText="" Callout="0" X="" Y="" Z="" RotationAngle="0" /&gt; (key point 0 = X, Y, Z)</summary>
    public partial class Balloon : XmlObject, FS.Balloon
    {
        public Balloon(Document doc, XElement xml) : base(doc, xml) { }
        public object Parent { get { return ParentObject; } }
        public string Layer { get { return Get("Layer"); } set { Set("Layer", value); } }
        public string BalloonText { get { return Get("BalloonText"); } set { Set("BalloonText", value); } }
        public int Callout { get { return GetI("Callout"); } set { Set("Callout", value); } }
        public double RotationAngle { get { return GetD("RotationAngle"); } set { Set("RotationAngle", value); } }
        public int KeyPointCount { get { return 1; } }
        public string get_Name(object opt = null) { return Get("Name"); }
        public string Name { get { return Get("Name"); } }
        public void Delete() { Xml.Remove(); OwnerDocument.Dirty = true; }
        /// <summary>
        /// Index is ignored in this stub: every index gives the one stored point X, Y, Z, typed as
        /// a start point with handle type 0. In Solid Edge each index returns its own key point.
        /// </summary>
        public void GetKeyPoint(int Index, ref double x, ref double y, ref double z, ref FW.KeyPointType KeyPointType, ref int HandleType)
        {
            x = X; y = Y; z = Z; KeyPointType = FW.KeyPointType.igKeyPointStart; HandleType = 0;
        }
        public void SetKeyPoint(int Index, double x, double y, double z) { Set("X", x); Set("Y", y); Set("Z", z); }
        public override string Describe() { return "Balloon " + Get("Name") + " '" + BalloonText + "'"; }
    }

    public partial class Groups : ObjectList<FS.Group>, FS.Groups
    {
        public Groups(XmlObject owner) : base(() => owner.Children<FS.Group>("Group")) { }
    }

    /// <summary>&lt;Group UserDefinedName="" Visible="true"&gt; text boxes &lt;/Group&gt;</summary>
    public partial class Group : XmlObject, FS.Group
    {
        public Group(Document doc, XElement xml) : base(doc, xml) { }
        public string UserDefinedName { get { return Get("UserDefinedName"); } set { Set("UserDefinedName", value); } }
        public string Name { get { return Get("Name", UserDefinedName); } }
        public bool Visible { get { return GetB("Visible", true); } set { Set("Visible", value); } }
        public FS.TextBoxes TextBoxes { get { return new TextBoxes(this); } }
        public override string ItemName { get { return Name; } }
        public override string Describe() { return "Group " + Name; }
    }

    public partial class Dimensions : ObjectList<FS.Dimension>, FS.Dimensions
    {
        public Dimensions(XmlObject owner) : base(() => owner.Xml.Descendants("Dimension").Select(x => (FS.Dimension)XmlObject.For(owner.OwnerDocument, x))) { }
    }

    /// <summary>&lt;Dimension Name="" Layer="" Value="0.05" X="" Y="" ... /&gt;; Type is igDimension (488188096).</summary>
    public partial class Dimension : XmlObject, FS.Dimension
    {
        public Dimension(Document doc, XElement xml) : base(doc, xml) { }
        public FW.ObjectType Type { get { return FW.ObjectType.igDimension; } }
        public string Name { get { return Get("Name"); } }
        public string Layer { get { return Get("Layer"); } set { Set("Layer", value); } }
        public double Value { get { return GetD("Value"); } }
        public object Document { get { return OwnerDocument; } }
        public object Parent { get { return ParentObject; } }
        public override string Describe() { return "Dimension " + Get("Name") + " = " + Get("Value"); }
    }
}

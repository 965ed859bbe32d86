// Stand-in for Solid Edge (not rebuilt): in-memory members the DraftBackground tool and its
// helpers in SolidEdgeDraftVALRETIA call (interfaces: ../Interop/DraftBackground.cs).
//   attribute sets of an element:  <TextBox ...><AttributeSet SetName="PBUTBTInfo" TemplateName="Title" /></TextBox>
//   text box font:                 <TextBox Font="Arial" FontName="" TextSize="0.0035" Bold="false" Italic="false" Color="0" ... />
//   balloon style:                 <Balloon StyleFont="Arial" StyleHeight="0.0035" CalloutTextWidthMode="seDimCalloutTextWidthAuto" ... />
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using FW = SolidEdgeFramework_VALRETIA;
using FS = SolidEdgeFrameworkSupport_VALRETIA;

namespace SEStandIn
{
    /// <summary>The attribute sets of one element: its &lt;AttributeSet SetName=".."&gt; children.</summary>
    public partial class AttributeSets : ObjectList<FW.AttributeSet>, FW.AttributeSets
    {
        readonly XmlObject _owner;
        public AttributeSets(XmlObject owner) : base(() => owner.Children<FW.AttributeSet>("AttributeSet")) { _owner = owner; }
        IEnumerable<AttributeSet> All() { return _owner.Children<AttributeSet>("AttributeSet"); }
        /// <summary>By 1-based index, or by the exact set name.</summary>
        public new FW.AttributeSet Item(object Index)
        {
            if (Index is string) return All().FirstOrDefault(s => s.SetName == (string)Index) ?? throw new ArgumentException("No attribute set " + Index);
            return base.Item(Index);
        }
        public FW.AttributeSet Add(string Name)
        {
            var x = new XElement("AttributeSet", new XAttribute("SetName", Name));
            _owner.Xml.Add(x);
            _owner.OwnerDocument.Dirty = true;
            return (AttributeSet)XmlObject.For(_owner.OwnerDocument, x);
        }
        public bool IsAttributeSetPresent(string Name) { return All().Any(s => s.SetName == Name); }
        public void Remove(string Name) { foreach (var s in All().Where(s => s.SetName == Name).ToList()) s.Xml.Remove(); _owner.OwnerDocument.Dirty = true; }
    }

    /// <summary>&lt;AttributeSet SetName="PBUTBTInfo" TemplateName="Title" /&gt;: each XML attribute but SetName is one attribute.</summary>
    [System.Reflection.DefaultMember("Item")]
    public partial class AttributeSet : XmlObject, FW.AttributeSet
    {
        public AttributeSet(Document doc, XElement xml) : base(doc, xml) { }
        public string SetName { get { return Get("SetName"); } }
        IEnumerable<SeAttribute> All() { return Xml.Attributes().Where(a => a.Name.LocalName != "SetName").Select(a => new SeAttribute(this, a.Name.LocalName)); }
        public int Count { get { return All().Count(); } }
        public FW.SeAttribute Item(object Index)
        {
            if (Index is string) return IsAttributePresent((string)Index) ? new SeAttribute(this, (string)Index) : throw new ArgumentException("No attribute " + Index);
            return All().ElementAt(Convert.ToInt32(Index) - 1);
        }
        /// <summary>
        /// The Type argument is ignored in this stub, and every new attribute starts as an empty
        /// string, whereas Solid Edge creates the attribute with the value type it is given.
        /// </summary>
        public FW.SeAttribute Add(string Name, FW.AttributeTypeConstants Type) { Set(Name, ""); return new SeAttribute(this, Name); }
        public bool IsAttributePresent(string Name) { return Name != "SetName" && Xml.Attribute(Name) != null; }
        public IEnumerator GetEnumerator() { return All().ToList().GetEnumerator(); }
        public override string Describe() { return "AttributeSet " + SetName; }
    }

    public partial class SeAttribute : FW.SeAttribute
    {
        readonly AttributeSet _set;
        public SeAttribute(AttributeSet set, string name) { _set = set; Name = name; }
        public string Name { get; private set; }
        public object Value { get { return _set.Get(Name); } set { _set.Set(Name, value); } }
    }

    public partial class TextBox : FS.TextEdit
    {
        public object AttributeSets { get { return new AttributeSets(this); } }
        public int HorizontalAlignment { get { return GetI("HorizontalAlignment"); } set { Set("HorizontalAlignment", value); } }
        public int VerticalAlignment { get { return GetI("VerticalAlignment"); } set { Set("VerticalAlignment", value); } }
        public int TextControlType { get { return GetI("TextControlType"); } set { Set("TextControlType", value); } }
        public int BorderType { get { return GetI("BorderType"); } set { Set("BorderType", value); } }
        public int BorderLineColor { get { return GetI("BorderLineColor"); } set { Set("BorderLineColor", value); } }
        public int BorderLineStyle { get { return GetI("BorderLineStyle"); } set { Set("BorderLineStyle", value); } }
        public double BorderLineWidth { get { return GetD("BorderLineWidth"); } set { Set("BorderLineWidth", value); } }
        public double BorderOffset { get { return GetD("BorderOffset"); } set { Set("BorderOffset", value); } }
        public FS.TextEdit Edit { get { return this; } }
        // TextEdit (kept on the text box element; its Name is FontName so it does not touch the box's Name)
        string FS.TextEdit.Name { get { return Get("FontName"); } set { Set("FontName", value); } }
        public string Font { get { return Get("Font", "Arial"); } set { Set("Font", value); } }
        public double TextSize { get { return GetD("TextSize", 0.0035); } set { Set("TextSize", value); } }
        public bool Bold { get { return GetB("Bold"); } set { Set("Bold", value); } }
        public bool Italic { get { return GetB("Italic"); } set { Set("Italic", value); } }
        public int Color { get { return GetI("Color"); } set { Set("Color", value); } }
    }

    public partial class Balloon : FS.BalloonStyle
    {
        public object AttributeSets { get { return new AttributeSets(this); } }
        public FS.DimCalloutTextWidthModeConstants CalloutTextWidthMode
        {
            get { return GetE("CalloutTextWidthMode", FS.DimCalloutTextWidthModeConstants.seDimCalloutTextWidthAuto); }
            set { Set("CalloutTextWidthMode", value.ToString()); }
        }
        public double CalloutTextWidth { get { return GetD("CalloutTextWidth"); } set { Set("CalloutTextWidth", value); } }
        public bool CalloutBorder { get { return GetB("CalloutBorder"); } set { Set("CalloutBorder", value); } }
        public double CalloutBorderHorizontalGap { get { return GetD("CalloutBorderHorizontalGap"); } set { Set("CalloutBorderHorizontalGap", value); } }
        public double CalloutBorderVerticalGap { get { return GetD("CalloutBorderVerticalGap"); } set { Set("CalloutBorderVerticalGap", value); } }
        public int CalloutHorizontalAlignment { get { return GetI("CalloutHorizontalAlignment"); } set { Set("CalloutHorizontalAlignment", value); } }
        public double CalloutTextAspectRatio { get { return GetD("CalloutTextAspectRatio", 1); } set { Set("CalloutTextAspectRatio", value); } }
        public double TextScale { get { return GetD("TextScale", 1); } set { Set("TextScale", value); } }
        public FS.BalloonStyle Style { get { return this; } }
        // BalloonStyle (kept on the balloon element as Style* attributes)
        string FS.BalloonStyle.Font { get { return Get("StyleFont", "Arial"); } set { Set("StyleFont", value); } }
        int FS.BalloonStyle.FontStyle { get { return GetI("StyleFontStyle"); } set { Set("StyleFontStyle", value); } }
        double FS.BalloonStyle.Height { get { return GetD("StyleHeight", 0.0035); } set { Set("StyleHeight", value); } }
        int FS.BalloonStyle.DrivenColor { get { return GetI("StyleDrivenColor"); } set { Set("StyleDrivenColor", value); } }
        bool FS.BalloonStyle.TextAutoFillBackground { get { return GetB("StyleTextAutoFillBackground"); } set { Set("StyleTextAutoFillBackground", value); } }
    }

    public partial class SolidEdgeTCE
    {
        /// <summary>Never connected: nothing to download.</summary>
        public void DownloadDocumentsFromServer(string ItemID, string ItemRevision, string FileName, string CachePath) { }
    }
}

namespace SEStandIn
{
    public partial class Sheet
    {
        /// <summary>
        /// A working sheet names its background (attribute Background); when a background sheet is
        /// renamed, the working sheets that show it follow, as they keep the sheet object in Solid Edge.
        /// </summary>
        void KeepBackgroundReferences(string newName)
        {
            string oldName = Get("Name", null);
            if (oldName == null || oldName == newName || SectionType != SolidEdgeDraft_VALRETIA.SheetSectionTypeConstants.igBackgroundSection) return;
            if (((Section)Section).SheetList.Any(s => s != this && s.Name == newName))
                throw new System.Runtime.InteropServices.COMException("TYPE_E_NAMECONFLICT: a background sheet named " + newName + " exists");
            foreach (var s in Draft.SectionOf(SolidEdgeDraft_VALRETIA.SheetSectionTypeConstants.igWorkingSection).SheetList)
                if (s.Get("Background", null) == oldName) s.Set("Background", newName);
        }
    }
}

// Stand-in for Solid Edge (not rebuilt): in-memory assembly (.asm), part (.par) and sheet metal (.psm)
// documents (XML).
//   <AssemblyDocument WeldmentAssembly="false">
//     <PropertySets>...</PropertySets>
//     <Occurrence Name="Plate.par:1" OccurrenceFileName="Plate.par" Quantity="1" IncludeInBom="true" Visible="true" X="0" Y="0" Z="0" />
//     <Occurrence Name="Sub.asm:1" OccurrenceFileName="Sub.asm" />     (a sub-assembly: its own .asm file)
//   </AssemblyDocument>
//   <PartDocument HardwareFile="false"><PropertySets>...</PropertySets></PartDocument>   (SheetMetalDocument alike)
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using FW = SolidEdgeFramework_VALRETIA;
using A = SolidEdgeAssembly_VALRETIA;
using P = SolidEdgePart_VALRETIA;

namespace SEStandIn
{
    public partial class AssemblyDocument : Document, A.AssemblyDocument
    {
        public AssemblyDocument(Application app, XDocument x, string full) : base(app, x, full) { }
        public override FW.DocumentTypeConstants Type { get { return FW.DocumentTypeConstants.igAssemblyDocument; } }
        public override string EnvironmentName { get { return "Assembly"; } }

        public List<Occurrence> OccurrenceList { get { return Children<Occurrence>("Occurrence").ToList(); } }
        public A.Occurrences Occurrences { get { return new Occurrences(this); } }
        /// <summary>
        /// Always false in this stub, unlike Solid Edge, where the value reports whether the
        /// document is currently in-place activated.
        /// </summary>
        public bool InPlaceActivated { get { return false; } }
        public bool WeldmentAssembly { get { return GetB("WeldmentAssembly"); } }
        public bool IsFileFamilyByDocument { get { return GetB("IsFileFamilyByDocument"); } }
        /// <summary>Attribute DisplayName ("file!member" for a family member), else the file name.</summary>
        public string DisplayName { get { return Get("DisplayName", Name); } }
        public A.AssemblyProperties AssemblyProperties { get { return new AssemblyProperties(this); } }
        /// <summary>
        /// Only reports the current state here: WriteAccess becomes true exactly when ReadOnly is
        /// false. Solid Edge instead tries to obtain write access to the document. Nothing is
        /// acquired here, and nothing changes when the attempt would fail.
        /// </summary>
        public void SeekWriteAccess(ref bool WriteAccess) { WriteAccess = !ReadOnly; }

        /// <summary>Pickable elements: the occurrences (all levels below as sub-occurrences are reached through them).</summary>
        public override IEnumerable<XmlObject> Elements() { return OccurrenceList.Cast<XmlObject>(); }
    }

    public partial class Occurrences : ObjectList<A.Occurrence>, A.Occurrences
    {
        public Occurrences(AssemblyDocument d) : base(() => d.OccurrenceList.Cast<A.Occurrence>()) { }
    }

    public partial class SubOccurrences : ObjectList<A.SubOccurrence>, A.SubOccurrences
    {
        /// <summary>The occurrences of occ's sub-assembly file (none when occ is a part), seen from parent.</summary>
        public SubOccurrences(object parent, Occurrence occ) : base(() =>
        {
            var sub = occ.Subassembly ? occ.OccurrenceDocument as AssemblyDocument : null;
            return sub == null ? Enumerable.Empty<A.SubOccurrence>() : sub.OccurrenceList.Select(o => (A.SubOccurrence)new SubOccurrence(parent, o));
        }) { }
    }

    /// <summary>An occurrence of the top assembly: one &lt;Occurrence&gt; element of its file.</summary>
    public partial class Occurrence : XmlObject, A.Occurrence
    {
        public Occurrence(Document doc, XElement xml) : base(doc, xml) { }
        public string Name { get { return Get("Name", Path.GetFileName(Get("OccurrenceFileName")) + ":1"); } }
        public string OccurrenceFileName { get { return OwnerDocument.Resolve(Get("OccurrenceFileName")); } }
        public bool Subassembly { get { return string.Equals(Path.GetExtension(Get("OccurrenceFileName")), ".asm", StringComparison.OrdinalIgnoreCase); } }
        /// <summary>The document of the occurrence's file (loaded on first use).</summary>
        public object OccurrenceDocument { get { return OwnerDocument.ReferencedDocument(Get("OccurrenceFileName")); } }
        public A.SubOccurrences SubOccurrences { get { return new SubOccurrences(this, this); } }
        public bool Visible { get { return GetB("Visible", true); } set { Set("Visible", value); } }
        public int Quantity { get { return GetI("Quantity", 1); } set { Set("Quantity", value); } }
        public int ItemNumber { get { return GetI("ItemNumber", Xml.ElementsBeforeSelf("Occurrence").Count() + 1); } }
        public bool IncludeInBom { get { return GetB("IncludeInBom", true); } set { Set("IncludeInBom", value); } }
        public object TopLevelDocument { get { return OwnerDocument; } }
        public object Application { get { return OwnerDocument.App; } }
        public object Parent { get { return OwnerDocument; } }
        public override string ItemName { get { return Name; } }
        public override string Describe() { return "Occurrence " + Name + " (" + Get("OccurrenceFileName") + ")"; }

        /// <summary>Attribute InternalComponent="name": a component inside the assembly file, no file of its own.</summary>
        public bool IsInternalComponent { get { return Get("InternalComponent", null) != null; } }
        public A.InternalComponent InternalComponent { get { return IsInternalComponent ? new InternalComponent(Get("InternalComponent")) : null; } }
        public bool HasBodyOverride { get { return GetB("HasBodyOverride"); } }
        public bool IsFamilyOfAssembly { get { return GetB("IsFamilyOfAssembly"); } }
        public bool IsStructuralFrameItem { get { return GetB("IsStructuralFrameItem"); } }
        public bool IsTube() { return GetB("IsTube"); }
        public bool IsPipeFitting { get { return GetB("IsPipeFitting"); } }
        public bool IsPipeSegment { get { return GetB("IsPipeSegment"); } }
        public bool IsNongraphic { get { return GetB("IsNongraphic"); } }
        public bool HasNongraphicQuantity { get { return Get("NongraphicQuantity", null) != null; } }
        public double NongraphicQuantity { get { return GetD("NongraphicQuantity"); } set { Set("NongraphicQuantity", value); } }
        public string NongraphicDescription { get { return Get("NongraphicDescription"); } set { Set("NongraphicDescription", value); } }
        public bool DisplayInSubAssembly { get { return GetB("DisplayInSubAssembly", true); } set { Set("DisplayInSubAssembly", value); } }
        public bool DisplayAsReference { get { return GetB("DisplayAsReference"); } set { Set("DisplayAsReference", value); } }
        public bool DisplayInDrawings { get { return GetB("DisplayInDrawings", true); } set { Set("DisplayInDrawings", value); } }
        public bool IncludeInPhysicalProperties { get { return GetB("IncludeInPhysicalProperties", true); } set { Set("IncludeInPhysicalProperties", value); } }
        public bool IncludeInInterference { get { return GetB("IncludeInInterference", true); } set { Set("IncludeInInterference", value); } }
        public bool Locatable { get { return GetB("Locatable", true); } set { Set("Locatable", value); } }
        /// <summary>Child element &lt;CustomProperty Name="" Value="" /&gt; of the occurrence; "" when absent.</summary>
        public string CustomPropertyValue(string Name)
        {
            var e = Xml.Elements("CustomProperty").FirstOrDefault(x => (string)x.Attribute("Name") == Name);
            return e == null ? "" : (string)e.Attribute("Value") ?? "";
        }
    }

    public partial class InternalComponent : A.InternalComponent
    {
        public InternalComponent(string name) { Name = name; }
        public string Name { get; private set; }
    }

    /// <summary>An occurrence below the top level, as seen from the top assembly (wraps the sub-assembly's occurrence).</summary>
    public partial class SubOccurrence : A.SubOccurrence
    {
        public SubOccurrence(object parent, Occurrence inner) { ParentOcc = parent; Inner = inner; }
        public object ParentOcc { get; private set; }
        public Occurrence Inner { get; private set; }
        public string Name { get { return Inner.Name; } }
        public bool Subassembly { get { return Inner.Subassembly; } }
        public object SubOccurrenceDocument { get { return Inner.OccurrenceDocument; } }
        public string SubOccurrenceFileName { get { return Inner.OccurrenceFileName; } }
        public A.SubOccurrences SubOccurrences { get { return new SubOccurrences(this, Inner); } }
        public A.Occurrence ThisAsOccurrence { get { return Inner; } }
        public bool Visible { get { return Inner.Visible; } set { Inner.Visible = value; } }
        public int ItemNumber { get { return Inner.ItemNumber; } }
        public object TopLevelDocument
        {
            get { object p = ParentOcc; while (p is SubOccurrence) p = ((SubOccurrence)p).ParentOcc; var o = p as Occurrence; return o == null ? null : o.TopLevelDocument; }
        }
        public object Application { get { return Inner.Application; } }
        public object Parent { get { return ParentOcc; } }
        public override string ToString() { return "SubOccurrence " + Name; }
        public bool IsInternalComponent { get { return Inner.IsInternalComponent; } }
        public A.InternalComponent InternalComponent { get { return Inner.InternalComponent; } }
        public bool HasBodyOverride { get { return Inner.HasBodyOverride; } }
        public bool ExcludeFromReports { get { return !Inner.IncludeInBom; } set { Inner.IncludeInBom = !value; } }
        public bool HideInSubassembly { get { return !Inner.DisplayInSubAssembly; } set { Inner.DisplayInSubAssembly = !value; } }
        public bool DisplayAsDraftReference { get { return Inner.DisplayAsReference; } set { Inner.DisplayAsReference = value; } }
        public bool HideInDrawing { get { return !Inner.DisplayInDrawings; } set { Inner.DisplayInDrawings = !value; } }
        public bool ExcludeFromPhysicalProperties { get { return !Inner.IncludeInPhysicalProperties; } set { Inner.IncludeInPhysicalProperties = !value; } }
        public bool ExcludeFromInterference { get { return !Inner.IncludeInInterference; } set { Inner.IncludeInInterference = !value; } }
        public bool Locatable { get { return Inner.Locatable; } set { Inner.Locatable = value; } }
        public string CustomPropertyValue(string Name) { return Inner.CustomPropertyValue(Name); }
    }

    /// <summary>&lt;AssemblyProperties&gt;&lt;AssemblyProperty&gt;&lt;Item Name="Name" Value="Weight" Type="8" /&gt;&lt;Item Name="Behavior" Value="Global" /&gt;...&lt;/AssemblyProperty&gt;&lt;/AssemblyProperties&gt;</summary>
    public partial class AssemblyProperties : A.AssemblyProperties
    {
        readonly AssemblyDocument _d;
        public AssemblyProperties(AssemblyDocument d) { _d = d; }
        public A.DefaultCustomOccurrenceProperties DefaultCustomOccurrenceProperties { get { return new DefaultCustomOccurrenceProperties(_d); } }
    }

    public partial class DefaultCustomOccurrenceProperties : ObjectList<A.AssemblyProperty>, A.DefaultCustomOccurrenceProperties
    {
        public DefaultCustomOccurrenceProperties(AssemblyDocument d)
            : base(() => d.Xml.Elements("AssemblyProperties").Elements("AssemblyProperty").Select(x => (A.AssemblyProperty)XmlObject.For(d, x))) { }
    }

    public partial class AssemblyProperty : XmlObject, A.AssemblyProperty
    {
        public AssemblyProperty(Document doc, XElement xml) : base(doc, xml) { }
        List<XElement> All { get { return Xml.Elements("Item").ToList(); } }
        XElement Find(string n) { return All.FirstOrDefault(e => (string)e.Attribute("Name") == n); }
        public int Count { get { return All.Count; } }
        public string GetNameByIndex(int Index) { return (string)All[Index - 1].Attribute("Name"); }
        public object GetItemValue(string Name) { var e = Find(Name); return e == null ? null : (string)e.Attribute("Value"); }
        public int GetItemType(string Name) { var e = Find(Name); return e == null ? 0 : (int?)e.Attribute("Type") ?? 8; }
    }

    public partial class PartDocument : Document, P.PartDocument
    {
        public PartDocument(Application app, XDocument x, string full) : base(app, x, full) { }
        public override FW.DocumentTypeConstants Type { get { return GetB("Synchronous") ? FW.DocumentTypeConstants.igSyncPartDocument : FW.DocumentTypeConstants.igPartDocument; } }
        public override string EnvironmentName { get { return GetB("Synchronous") ? "DMPart" : "Part"; } }
        public bool HardwareFile { get { return GetB("HardwareFile"); } }
    }

    public partial class SheetMetalDocument : Document, P.SheetMetalDocument
    {
        public SheetMetalDocument(Application app, XDocument x, string full) : base(app, x, full) { }
        public override FW.DocumentTypeConstants Type { get { return GetB("Synchronous") ? FW.DocumentTypeConstants.igSyncSheetMetalDocument : FW.DocumentTypeConstants.igSheetMetalDocument; } }
        public override string EnvironmentName { get { return GetB("Synchronous") ? "DMSheetMetal" : "SheetMetal"; } }
        public bool HardwareFile { get { return GetB("HardwareFile"); } }
    }
}

// Stand-in for Solid Edge (not rebuilt): SolidEdgeDraft_VALRETIA members beyond SolidEdgeDraftVALRETIA's own copies
// (its src/SolidEdgeDraft_VALRETIA/*.cs are compiled into this assembly and extended here).
using System.Collections;
using System.Reflection;

namespace SolidEdgeDraft_VALRETIA
{
    /// <summary>
    /// Takes the place of System.Runtime.InteropServices.TypeIdentifierAttribute for SolidEdgeDraftVALRETIA's own interface files
    /// (a namespace member wins over their using): with the real attribute the compiler treats those
    /// interfaces as embedded (NoPIA) types that other assemblies can't use.
    /// </summary>
    [System.AttributeUsage(System.AttributeTargets.All)]
    internal sealed class TypeIdentifierAttribute : System.Attribute
    {
        public TypeIdentifierAttribute() { }
        /// <summary>
        /// Both constructors ignore their arguments, unlike
        /// System.Runtime.InteropServices.TypeIdentifierAttribute, which keeps scope and identifier
        /// and returns them from its Scope and Identifier properties; this attribute exposes
        /// neither.
        /// </summary>
        public TypeIdentifierAttribute(string scope, string identifier) { }
    }

    public enum ModelLinkTypeConstants { igPartModel = 1, igAssemblyModel = 2, igSheetMetalModel = 3, igWeldmentModel = 4 }

    /// <summary>A draft document is also a SolidEdgeFramework_VALRETIA.SolidEdgeDocument (Name, FullName, Properties ...).</summary>
    public partial interface DraftDocument : SolidEdgeFramework_VALRETIA.SolidEdgeDocument
    {
        Sheet ActiveSheet { get; }
        ModelLinks ModelLinks { get; }
        object Layers { get; }
    }

    [DefaultMember("Item")]
    public partial interface Sheets : IEnumerable
    {
        int Count { get; }
        Sheet Item(object Index);
        Sheet Add(object SheetType = null);
        Sheet AddSheet(string Name, SheetSectionTypeConstants SectionType, Sheet SheetToInsertBefore, Sheet SheetToInsertAfter);
    }

    public partial interface Sheet
    {
        int Index { get; }
        bool BackgroundVisible { get; set; }
        Section Section { get; }
        DrawingViews DrawingViews { get; }
        BlockOccurrences BlockOccurrences { get; }
        object TextBoxes { get; }
        object Balloons { get; }
        object Groups { get; }
        object Dimensions { get; }
        SolidEdgeFramework_VALRETIA.Layers Layers { get; }
        object Parent { get; }
        void Activate();
        void Delete();
    }

    public partial interface Section
    {
        SheetSectionTypeConstants Type { get; }
    }

    public partial interface SheetSetup
    {
        double SheetWidth { get; set; }
        double SheetHeight { get; set; }
        PaperUnitConstants PaperUnits { get; }
        PaperSizeConstants SheetSizeOption { get; set; }
    }

    [DefaultMember("Item")]
    public partial interface DrawingViews : IEnumerable
    {
        int Count { get; }
        DrawingView Item(object Index);
    }

    public partial interface DrawingView
    {
        string Name { get; set; }
        string Caption { get; set; }
        ModelLink ModelLink { get; }
        object Parent { get; }
    }

    [DefaultMember("Item")]
    public partial interface ModelLinks : IEnumerable
    {
        int Count { get; }
        ModelLink Item(object Index);
    }

    public partial interface ModelLink
    {
        string FileName { get; }
        ModelLinkTypeConstants ModelType { get; }
        object ModelDocument { get; }
    }

    public partial interface BlockOccurrences : IEnumerable
    {
        int Count { get; }
        BlockOccurrence Item(object Index);
    }

    public partial interface BlockOccurrence
    {
        string Name { get; }
        object Parent { get; }
        Block Block { get; }
        BlockView BlockView { get; }
        void BlockViewToOccurrence(double x, double y, ref double ox, ref double oy);
    }

    public partial interface Block
    {
        string Name { get; }
    }

    public partial interface BlockView
    {
        SolidEdgeFrameworkSupport_VALRETIA.TextBoxes TextBoxes { get; }
        SolidEdgeFrameworkSupport_VALRETIA.Balloons Balloons { get; }
    }
}

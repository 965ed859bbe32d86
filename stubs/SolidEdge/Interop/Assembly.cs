// Stand-in for Solid Edge (not rebuilt): SolidEdgeAssembly_VALRETIA (assembly documents and their
// occurrences). Only the members the product calls.
using System.Collections;
using System.Reflection;

namespace SolidEdgeAssembly_VALRETIA
{
    /// <summary>An assembly document is also a SolidEdgeFramework_VALRETIA.SolidEdgeDocument.</summary>
    public partial interface AssemblyDocument : SolidEdgeFramework_VALRETIA.SolidEdgeDocument
    {
        Occurrences Occurrences { get; }
        bool InPlaceActivated { get; }
        bool WeldmentAssembly { get; }
        bool IsFileFamilyByDocument { get; }
        string DisplayName { get; }
        AssemblyProperties AssemblyProperties { get; }
        void SeekWriteAccess(ref bool WriteAccess);
    }

    [DefaultMember("Item")]
    public partial interface Occurrences : IEnumerable
    {
        int Count { get; }
        Occurrence Item(object Index);
    }

    [DefaultMember("Item")]
    public partial interface SubOccurrences : IEnumerable
    {
        int Count { get; }
        SubOccurrence Item(object Index);
    }

    public partial interface Occurrence
    {
        string Name { get; }
        bool Subassembly { get; }
        object OccurrenceDocument { get; }
        string OccurrenceFileName { get; }
        SubOccurrences SubOccurrences { get; }
        bool Visible { get; set; }
        int Quantity { get; set; }
        int ItemNumber { get; }
        bool IncludeInBom { get; set; }
        object TopLevelDocument { get; }
        object Application { get; }
        object Parent { get; }
        bool IsInternalComponent { get; }
        InternalComponent InternalComponent { get; }
        bool HasBodyOverride { get; }
        bool IsFamilyOfAssembly { get; }
        bool IsStructuralFrameItem { get; }
        bool IsTube();
        bool IsPipeFitting { get; }
        bool IsPipeSegment { get; }
        bool IsNongraphic { get; }
        bool HasNongraphicQuantity { get; }
        double NongraphicQuantity { get; set; }
        string NongraphicDescription { get; set; }
        bool DisplayInSubAssembly { get; set; }
        bool DisplayAsReference { get; set; }
        bool DisplayInDrawings { get; set; }
        bool IncludeInPhysicalProperties { get; set; }
        bool IncludeInInterference { get; set; }
        bool Locatable { get; set; }
        string CustomPropertyValue(string Name);
    }

    /// <summary>A component that lives inside its assembly file (e.g. a weldment sketch), no document of its own.</summary>
    public partial interface InternalComponent
    {
        string Name { get; }
    }

    public partial interface SubOccurrence
    {
        string Name { get; }
        bool Subassembly { get; }
        object SubOccurrenceDocument { get; }
        string SubOccurrenceFileName { get; }
        SubOccurrences SubOccurrences { get; }
        Occurrence ThisAsOccurrence { get; }
        bool Visible { get; set; }
        int ItemNumber { get; }
        object TopLevelDocument { get; }
        object Application { get; }
        object Parent { get; }
        bool IsInternalComponent { get; }
        InternalComponent InternalComponent { get; }
        bool HasBodyOverride { get; }
        bool ExcludeFromReports { get; set; }
        bool HideInSubassembly { get; set; }
        bool DisplayAsDraftReference { get; set; }
        bool HideInDrawing { get; set; }
        bool ExcludeFromPhysicalProperties { get; set; }
        bool ExcludeFromInterference { get; set; }
        bool Locatable { get; set; }
        string CustomPropertyValue(string Name);
    }

    public partial interface AssemblyProperties
    {
        DefaultCustomOccurrenceProperties DefaultCustomOccurrenceProperties { get; }
    }

    /// <summary>The assembly's occurrence property definitions, each an AssemblyProperty (1-based).</summary>
    [DefaultMember("Item")]
    public partial interface DefaultCustomOccurrenceProperties : IEnumerable
    {
        int Count { get; }
        AssemblyProperty Item(object Index);
    }

    public partial interface AssemblyProperty
    {
        int Count { get; }
        string GetNameByIndex(int Index);
        object GetItemValue(string Name);
        int GetItemType(string Name);
    }
}

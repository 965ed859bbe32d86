// Stand-in for Solid Edge (not rebuilt): SolidEdgePart_VALRETIA (part and sheet metal documents).
namespace SolidEdgePart_VALRETIA
{
    public enum PartGlobalConstants { igPartMaterial = 8 }
    public enum SheetMetalGlobalConstants { igSheetMetalMaterial = 8, igSheetMetalGageThickness = 27 }

    /// <summary>A part document is also a SolidEdgeFramework_VALRETIA.SolidEdgeDocument.</summary>
    public partial interface PartDocument : SolidEdgeFramework_VALRETIA.SolidEdgeDocument
    {
        bool HardwareFile { get; }
    }

    public partial interface SheetMetalDocument : SolidEdgeFramework_VALRETIA.SolidEdgeDocument
    {
        bool HardwareFile { get; }
    }
}

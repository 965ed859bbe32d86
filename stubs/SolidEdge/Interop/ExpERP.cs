// Stand-in for Solid Edge (not rebuilt): members ExpERP calls (through SolidEdgeDraftVALRETIA's PhysicalProperties):
// the physical properties (mass) of parts, sheet metal parts and assemblies.
using System.Collections;
using System.Reflection;

namespace SolidEdgePart_VALRETIA
{
    public partial interface PartDocument
    {
        Models Models { get; }
    }

    public partial interface SheetMetalDocument
    {
        Models Models { get; }
    }

    [DefaultMember("Item")]
    public partial interface Models : IEnumerable
    {
        int Count { get; }
        Model Item(object Index);
    }

    public partial interface Model
    {
        void GetPhysicalProperties(out int Status, out double Density, out double Accuracy, out double Volume, out double Area, out double Mass,
            out object CenterOfGravity, out object CenterOfVolume, out object GlobalMomentsOfInteria, out object PrincipalMomentsOfInteria,
            out object PrincipalAxes, out object RadiiOfGyration, out double RelativeAccuracyAchieved);
    }
}

namespace SolidEdgeAssembly_VALRETIA
{
    public partial interface AssemblyDocument
    {
        void GetPhysicalProperties(out int Status, out double Density, out double Accuracy, out double Volume, out double Area, out double Mass,
            out object CenterOfGravity, out object CenterOfVolume, out object GlobalMomentsOfInteria, out object PrincipalMomentsOfInteria,
            out object PrincipalAxes, out object RadiiOfGyration, out double RelativeAccuracyAchieved);
    }
}

// Stand-in for Solid Edge (not rebuilt): the physical properties ExpERP reads. They are written in
// the document's root element: <PartDocument Mass="1.25" Density="7850" Volume="0.00016"> (kg, kg/m3, m3);
// without Mass they count as not computed (Status 0). An assembly's mass is its own Mass attribute.
using System.Collections.Generic;
using System.Linq;
using P = SolidEdgePart_VALRETIA;

namespace SEStandIn
{
    public partial class PartDocument
    {
        public P.Models Models { get { return new Models(this); } }
    }

    public partial class SheetMetalDocument
    {
        public P.Models Models { get { return new Models(this); } }
    }

    /// <summary>The one design body of a part document.</summary>
    public partial class Models : ObjectList<P.Model>, P.Models
    {
        public Models(Document d) : base(() => new P.Model[] { new Model(d) }) { }
    }

    public partial class Model : P.Model
    {
        readonly Document _d;
        public Model(Document d) { _d = d; }
        public void GetPhysicalProperties(out int Status, out double Density, out double Accuracy, out double Volume, out double Area, out double Mass,
            out object CenterOfGravity, out object CenterOfVolume, out object GlobalMomentsOfInteria, out object PrincipalMomentsOfInteria,
            out object PrincipalAxes, out object RadiiOfGyration, out double RelativeAccuracyAchieved)
        {
            Status = _d.Xml.Attribute("Mass") == null ? 0 : 1;
            Mass = _d.GetD("Mass"); Density = _d.GetD("Density"); Volume = _d.GetD("Volume");
            Accuracy = 0.99; Area = 0; RelativeAccuracyAchieved = 0.99;
            CenterOfGravity = new double[3]; CenterOfVolume = new double[3]; GlobalMomentsOfInteria = new double[6];
            PrincipalMomentsOfInteria = new double[3]; PrincipalAxes = new double[9]; RadiiOfGyration = new double[3];
        }
    }

    public partial class AssemblyDocument
    {
        /// <summary>The same values as a part's design body, from the assembly's own root attributes.</summary>
        public void GetPhysicalProperties(out int Status, out double Density, out double Accuracy, out double Volume, out double Area, out double Mass,
            out object CenterOfGravity, out object CenterOfVolume, out object GlobalMomentsOfInteria, out object PrincipalMomentsOfInteria,
            out object PrincipalAxes, out object RadiiOfGyration, out double RelativeAccuracyAchieved)
        {
            new Model(this).GetPhysicalProperties(out Status, out Density, out Accuracy, out Volume, out Area, out Mass, out CenterOfGravity, out CenterOfVolume,
                out GlobalMomentsOfInteria, out PrincipalMomentsOfInteria, out PrincipalAxes, out RadiiOfGyration, out RelativeAccuracyAchieved);
        }
    }
}

// Stand-in for Solid Edge (not rebuilt): SolidEdgeFrameworkSupport_VALRETIA (2D annotation objects
// of a draft sheet: text boxes, balloons, groups, dimensions). Only the members the product calls.
using System.Collections;
using System.Reflection;

namespace SolidEdgeFrameworkSupport_VALRETIA
{
    public enum DimCalloutTextWidthModeConstants { seDimCalloutTextWidthWrapped = 0, seDimCalloutTextWidthAuto = 1, seDimCalloutTextWidthFixed = 2 }

    public partial interface TextBox
    {
        object Parent { get; }
        string Layer { get; set; }
        string Text { get; set; }
        double Width { get; set; }
        double Height { get; set; }
        string get_Name(object opt = null);
        void GetOrigin(out double x, out double y, out double z);
        void SetOrigin(double x, double y, double z);
        void Delete();
    }

    [DefaultMember("Item")]
    public partial interface TextBoxes : IEnumerable
    {
        int Count { get; }
        TextBox Item(object Index);
        TextBox AddByTwoPoints(double x1, double y1, double z1, double x2, double y2, double z2);
    }

    public partial interface Balloon
    {
        object Parent { get; }
        string Layer { get; set; }
        string BalloonText { get; set; }
        int Callout { get; set; }
        double RotationAngle { get; set; }
        int KeyPointCount { get; }
        string get_Name(object opt = null);
        void Delete();
        void GetKeyPoint(int Index, ref double x, ref double y, ref double z, ref SolidEdgeFramework_VALRETIA.KeyPointType KeyPointType, ref int HandleType);
        void SetKeyPoint(int Index, double x, double y, double z);
    }

    [DefaultMember("Item")]
    public partial interface Balloons : IEnumerable
    {
        int Count { get; }
        Balloon Item(object Index);
        Balloon Add(double x, double y, double z);
    }

    public partial interface Group
    {
        string UserDefinedName { get; set; }
        string Name { get; }
        bool Visible { get; set; }
        TextBoxes TextBoxes { get; }
    }

    [DefaultMember("Item")]
    public partial interface Groups : IEnumerable
    {
        int Count { get; }
        Group Item(object Index);
    }

    /// <summary>Type answers SolidEdgeFramework_VALRETIA.ObjectType.igDimension = 488188096.</summary>
    public partial interface Dimension
    {
        SolidEdgeFramework_VALRETIA.ObjectType Type { get; }
        string Name { get; }
        string Layer { get; set; }
        double Value { get; }
        object Document { get; }
        object Parent { get; }
    }

    [DefaultMember("Item")]
    public partial interface Dimensions : IEnumerable
    {
        int Count { get; }
        Dimension Item(object Index);
    }
}

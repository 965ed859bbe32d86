// Stand-in for Solid Edge (not rebuilt): the dimension members DimEdit and GeneralTol call.
//   <Dimension Name="D1" Layer="Default" DimensionType="igLinearDimension" Value="0.05" X="0.1" Y="0.08"
//              X1="0.075" Y1="0.08" X2="0.125" Y2="0.08" DisplayType="igDimModelValue" PrefixString="" ...>
//     <DimStyle Name="ISO" Height="0.0035" TerminatorType="igDimFilledArrow" ... />
//   </Dimension>
//   <DimensionStyle Name="ISO" TerminatorType="igDimFilledArrow" Height="0.0035" />  (document level)
// Every member is the attribute of its own name (enums by name or number). Value is in metres
// (radians for angles). X1/Y1/Z1 and X2/Y2/Z2 are the two terminators (arrow tips) of the dimension
// line; without them the line runs horizontally through X/Y with the length Value. Dimension.Style
// is the dimension's own <DimStyle> element (made on the first change); an attribute it lacks comes
// from the document's <DimensionStyle> of the same Name. BringToFront moves the element to the end
// of its parent (drawn last).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using FS = SolidEdgeFrameworkSupport_VALRETIA;

namespace SEStandIn
{
    public partial class Dimension
    {
        public FS.DimTypeConstants DimensionType { get { return GetE("DimensionType", FS.DimTypeConstants.igLinearDimension); } }
        public FS.DimStyle Style { get { return Wrap(Xml, () => new DimStyle(OwnerDocument, this)); } }
        public bool DisplayHalf { get { return GetB("DisplayHalf"); } }
        public string ShaftClassString { get { return Get("ShaftClassString"); } }
        public string HoleClassString { get { return Get("HoleClassString"); } }
        public bool TerminatorPosition { get { return GetB("TerminatorPosition"); } set { Set("TerminatorPosition", value); } }
        public FS.DimDispTypeConstants DisplayType { get { return GetE("DisplayType", FS.DimDispTypeConstants.igDimDispNormal); } set { Set("DisplayType", value); } }
        public bool Inspection { get { return GetB("Inspection"); } set { Set("Inspection", value); } }
        public bool UseStandardLimitAndFitTolerance { get { return GetB("UseStandardLimitAndFitTolerance"); } set { Set("UseStandardLimitAndFitTolerance", value); } }
        public string PrefixString { get { return Get("PrefixString"); } set { Set("PrefixString", value ?? ""); } }
        public string SuffixString { get { return Get("SuffixString"); } set { Set("SuffixString", value ?? ""); } }
        public string SuperfixString { get { return Get("SuperfixString"); } set { Set("SuperfixString", value ?? ""); } }
        public string SubfixString { get { return Get("SubfixString"); } set { Set("SubfixString", value ?? ""); } }
        public string SubfixString2 { get { return Get("SubfixString2"); } set { Set("SubfixString2", value ?? ""); } }
        public string OverrideString { get { return Get("OverrideString"); } set { Set("OverrideString", value ?? ""); } }
        public string PrimaryUpperTolerance { get { return Get("PrimaryUpperTolerance"); } set { Set("PrimaryUpperTolerance", value ?? ""); } }
        public string PrimaryLowerTolerance { get { return Get("PrimaryLowerTolerance"); } set { Set("PrimaryLowerTolerance", value ?? ""); } }
        public string PrimaryToleranceSymbol { get { return Get("PrimaryToleranceSymbol"); } set { Set("PrimaryToleranceSymbol", value ?? ""); } }
        public FS.DimBreakPositionConstants BreakPosition { get { return GetE("BreakPosition", FS.DimBreakPositionConstants.igDimBreakCenter); } set { Set("BreakPosition", value); } }
        public double BreakDistance { get { return GetD("BreakDistance"); } set { Set("BreakDistance", value); } }
        public bool EnablePrefix { get { return GetB("EnablePrefix", true); } set { Set("EnablePrefix", value); } }

        public void BringToFront()
        {
            var parent = Xml.Parent;
            if (parent == null || parent.LastNode == Xml) return;
            Xml.Remove();
            parent.Add(Xml);
            if (OwnerDocument != null) OwnerDocument.Dirty = true;
        }

        public FS.DisplayData GetDisplayData() { return new DisplayData(this); }

        /// <summary>The two terminator points of the dimension line (see the file head).</summary>
        internal double[][] TerminatorPoints()
        {
            if (Xml.Attribute("X1") != null || Xml.Attribute("X2") != null)
                return new[] { new[] { GetD("X1"), GetD("Y1"), GetD("Z1") }, new[] { GetD("X2"), GetD("Y2"), GetD("Z2") } };
            double half = Math.Abs(Value) / 2;
            return new[] { new[] { X - half, Y, Z }, new[] { X + half, Y, Z } };
        }
    }

    /// <summary>The style of one dimension: its &lt;DimStyle&gt; child, falling back to the document's &lt;DimensionStyle&gt; of that Name.</summary>
    public partial class DimStyle : XmlObject, FS.DimStyle
    {
        readonly Dimension _dim;

        public DimStyle(Document doc, XElement xml) : base(doc, xml) { }
        internal DimStyle(Document doc, Dimension dim) : base(doc, dim.Xml) { _dim = dim; }

        XElement Own { get { return _dim == null ? Xml : _dim.Xml.Element("DimStyle"); } }

        XElement Named(string styleName)
        {
            if (OwnerDocument == null || string.IsNullOrEmpty(styleName)) return null;
            return OwnerDocument.Xml.Descendants("DimensionStyle").FirstOrDefault(e => string.Equals((string)e.Attribute("Name"), styleName, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>The own &lt;DimStyle&gt; attribute, else the named document style's (Name itself has no fallback).</summary>
        public override string Get(string name, string def = "")
        {
            var own = Own;
            var a = own == null ? null : own.Attribute(name);
            if (a == null && name != "Name")
            {
                var named = Named(Get("Name", null));
                a = named == null ? null : named.Attribute(name);
            }
            return a == null ? def : a.Value;
        }

        /// <summary>Writes into the dimension's own &lt;DimStyle&gt; (made on the first change).</summary>
        public override void Set(string name, object value)
        {
            string s = AttributeText(value);
            if (Get(name, null) == s) return;
            var own = Own;
            if (own == null) { own = new XElement("DimStyle"); _dim.Xml.AddFirst(own); }
            own.SetAttributeValue(name, s);
            if (OwnerDocument != null) OwnerDocument.Dirty = true;
        }

        public string Name { get { return Get("Name"); } set { Set("Name", value ?? ""); } }
        public double Height { get { return GetD("Height", 0.0035); } set { Set("Height", value); } }
        public FS.DimTermTypeConstants TerminatorType { get { return GetE("TerminatorType", FS.DimTermTypeConstants.igDimFilledArrow); } set { Set("TerminatorType", value); } }
        public FS.DimTermTypeConstants OriginTerminatorType { get { return GetE("OriginTerminatorType", FS.DimTermTypeConstants.igDimFilledArrow); } set { Set("OriginTerminatorType", value); } }
        public FS.DimTermDisplayTypeConstants TerminatorDisplay { get { return GetE("TerminatorDisplay", FS.DimTermDisplayTypeConstants.igDimTermDisplayOriginAndEnd); } set { Set("TerminatorDisplay", value); } }
        public FS.DimProjDisplayTypeConstants ProjectionLineDisplay { get { return GetE("ProjectionLineDisplay", FS.DimProjDisplayTypeConstants.igDimProjDisplayDefault); } set { Set("ProjectionLineDisplay", value); } }
        public FS.DimProjDisplayTypeConstants ProjectionLineDisplayForIntersectionPoint { get { return GetE("ProjectionLineDisplayForIntersectionPoint", FS.DimProjDisplayTypeConstants.igDimProjNone); } set { Set("ProjectionLineDisplayForIntersectionPoint", value); } }
        public FS.DimTextOrientationConstants TextOrientation { get { return GetE("TextOrientation", FS.DimTextOrientationConstants.igDimTextOrientHorizontal); } set { Set("TextOrientation", value); } }
        public bool TextAutoFillBackground { get { return GetB("TextAutoFillBackground"); } set { Set("TextAutoFillBackground", value); } }
        public bool AutoSuppressDiameter { get { return GetB("AutoSuppressDiameter"); } set { Set("AutoSuppressDiameter", value); } }
        public bool SuppressSymmetricDiameterSymbol { get { return GetB("SuppressSymmetricDiameterSymbol"); } set { Set("SuppressSymmetricDiameterSymbol", value); } }
        public FS.DimSymbolPositionConstants SymbolPosition { get { return GetE("SymbolPosition", FS.DimSymbolPositionConstants.igDimSymDefault); } set { Set("SymbolPosition", value); } }
        public FS.DimNTSTypeConstants NTSSymbol { get { return GetE("NTSSymbol", FS.DimNTSTypeConstants.igDimNTSNone); } set { Set("NTSSymbol", value); } }
        public string HoleCalloutSimple { get { return Get("HoleCalloutSimple"); } set { Set("HoleCalloutSimple", value ?? ""); } }
        public string HoleCalloutCounterbore { get { return Get("HoleCalloutCounterbore"); } set { Set("HoleCalloutCounterbore", value ?? ""); } }
        public string HoleCalloutCounterdrill { get { return Get("HoleCalloutCounterdrill"); } set { Set("HoleCalloutCounterdrill", value ?? ""); } }
        public string HoleCalloutCountersink { get { return Get("HoleCalloutCountersink"); } set { Set("HoleCalloutCountersink", value ?? ""); } }
        public bool LineConnect { get { return GetB("LineConnect"); } set { Set("LineConnect", value); } }
    }

    /// <summary>Graphic data of a dimension: its two terminators, taken from the dimension's line.</summary>
    public partial class DisplayData : FS.DisplayData
    {
        readonly Dimension _dim;
        public DisplayData(Dimension dim) { _dim = dim; }

        /// <summary>
        /// Fixed at 2 in this stub, whatever the dimension type. Solid Edge reports how many
        /// terminators the dimension actually has.
        /// </summary>
        public int GetTerminatorCount() { return 2; }

        public void GetTerminatorAtIndex(int Index, ref FS.DimTermTypeConstants Type, ref bool Flipped,
            ref double x, ref double y, ref double z, ref double xLeft, ref double yLeft, ref double zLeft,
            ref double xRight, ref double yRight, ref double zRight, ref double Size)
        {
            var p = _dim.TerminatorPoints()[Index];
            var style = (DimStyle)_dim.Style;
            Type = Index == 0 ? style.OriginTerminatorType : style.TerminatorType;
            Flipped = _dim.TerminatorPosition;
            x = p[0]; y = p[1]; z = p[2];
            // The left and right points are simply set to the tip itself. Solid Edge gives the
            // terminator's own left and right points, so code here that measures the arrow's width
            // or direction from them always sees zero.
            xLeft = xRight = x; yLeft = yRight = y; zLeft = zRight = z;
            Size = style.Height;
        }
    }

    /// <summary>A named dimension style of a document: &lt;DimensionStyle Name="ISO" TerminatorType="..." /&gt;.</summary>
    public partial class DimensionStyle : XmlObject, FS.DimensionStyle
    {
        public DimensionStyle(Document doc, XElement xml) : base(doc, xml) { }
        public string Name { get { return Get("Name"); } }
        public FS.DimTermTypeConstants TerminatorType { get { return GetE("TerminatorType", FS.DimTermTypeConstants.igDimFilledArrow); } set { Set("TerminatorType", value); } }
    }

    /// <summary>The DimensionStyles of a document (its &lt;DimensionStyle&gt; elements).</summary>
    public partial class DimensionStyles : ObjectList<FS.DimensionStyle>, FS.DimensionStyles
    {
        public DimensionStyles(Document doc) : base(() => doc.Xml.Descendants("DimensionStyle").Select(x => XmlObject.For(doc, x) as FS.DimensionStyle).Where(s => s != null)) { }
    }
}

// Stand-in for Solid Edge (not rebuilt): the dimension members DimEdit and GeneralTol call
// (Dimension, its per-dimension DimStyle, DisplayData, the document's DimensionStyles) and the
// dimension enums. Implementation: ../Model/DimEdit.cs.
// The code mixes two name families inside one enum; names that mean the same thing share a value
// (igLinearDimension = igDimLinear, igBaseTolDisplay = igDimTwoPlaceValue, ...), so a state written
// under one name is recognised under the other.
using System.Collections;
using System.Reflection;

namespace SolidEdgeFrameworkSupport_VALRETIA
{
    public enum DimTypeConstants
    {
        igLinearDimension = 1, igDimLinear = 1,
        igRadialDimension = 2, igDimRadius = 2,
        igAngularDimension = 3, igDimAngular = 3,
        igDiameterDimension = 4, igDimDiameter = 4,
        igArcLengthDimension = 5,
        igCoordinateDimension = 6,
        igAngularCoordinateDimension = 7, igDimAngularCoordinate = 7,
        igSphericalDiameterDimension = 8,
        igCylindricalDiameterDimension = 9,
        igDimTangent = 12,
        igDimCenterPoint = 13,
    }

    /// <summary>
    /// Display types. Unit tolerance (+a/-b) display: igBaseTolDisplay = igDimTwoPlaceValue; alpha
    /// (nominal) tolerance display: igLimitDisplay = igDimNominalValue; stacked limits:
    /// igFullStackDisplay = igDimAltAndPrimAlphaTol.
    /// </summary>
    public enum DimDispTypeConstants
    {
        igDimDispNormal = 0,
        igDimDispReference = 1,
        igDimDispOverlap = 2,
        igDimDispBasic = 3,
        igDimModelValue = 4,
        igDimHoleCallout = 5,
        igDimNominalValue = 6, igLimitDisplay = 6,
        igDimTwoPlaceValue = 7, igBaseTolDisplay = 7,
        igDimAltAndPrimAlphaTol = 8, igFullStackDisplay = 8,
        igDimAltValue = 9,
        igDimAltValueWithStackedTol = 10,
        igDimAltValueWithStackedLimit = 11,
        igDimAlignAndNominalValues = 12,
        igDimAlignAndAltValues = 13,
        igDimAlignAndAltNominalValues = 14,
    }

    public enum DimTermTypeConstants { igDimArrowStill = 0, igFilledArrow = 1, igDimFilledArrow = 1, igDimDot = 2 }

    /// <summary>Which terminators show: both ends = igBothTerminators = igDimTermDisplayOriginAndEnd.</summary>
    public enum DimTermDisplayTypeConstants
    {
        igDimTermDisplayNone = 0,
        igDimTerminator = 1,
        igDimExtension = 2,
        igBothTerminators = 3, igDimTermDisplayOriginAndEnd = 3,
        igDimBothTermAndProjLines = 4,
    }

    /// <summary>Projection lines: both = igBothProjections = igDimProjBoth.</summary>
    public enum DimProjDisplayTypeConstants
    {
        igDimProjNone = 0,
        igDimProjExtended = 1,
        igDimProjAuto = 2,
        igBothProjections = 3, igDimProjBoth = 3,
        igDimProjDisplayDefault = 4,
        igDimProjDisplay = 5,
    }

    public enum DimTextOrientationConstants { igDimTextOrientHorizontal = 0, igDimTextOrientAlignedInside = 1 }
    public enum DimBreakPositionConstants { igDimBreakCenter = 0, igDimBreakLeft = 1, igDimBreakRight = 2 }
    public enum DimSymbolPositionConstants { igDimSymDefault = 0, igDimSymBefore = 1 }
    public enum DimNTSTypeConstants { igDimNTSNone = 0, igDimNTSBasic = 1 }

    public partial interface Dimension
    {
        DimTypeConstants DimensionType { get; }
        DimStyle Style { get; }
        bool DisplayHalf { get; }
        string ShaftClassString { get; }
        string HoleClassString { get; }
        bool TerminatorPosition { get; set; }
        DimDispTypeConstants DisplayType { get; set; }
        bool Inspection { get; set; }
        bool UseStandardLimitAndFitTolerance { get; set; }
        string PrefixString { get; set; }
        string SuffixString { get; set; }
        string SuperfixString { get; set; }
        string SubfixString { get; set; }
        string SubfixString2 { get; set; }
        string OverrideString { get; set; }
        string PrimaryUpperTolerance { get; set; }
        string PrimaryLowerTolerance { get; set; }
        string PrimaryToleranceSymbol { get; set; }
        DimBreakPositionConstants BreakPosition { get; set; }
        double BreakDistance { get; set; }
        bool EnablePrefix { get; set; }
        void BringToFront();
        DisplayData GetDisplayData();
    }

    /// <summary>The style settings of one dimension (Dimension.Style).</summary>
    public partial interface DimStyle
    {
        string Name { get; set; }
        double Height { get; set; }
        DimTermTypeConstants TerminatorType { get; set; }
        DimTermTypeConstants OriginTerminatorType { get; set; }
        DimTermDisplayTypeConstants TerminatorDisplay { get; set; }
        DimProjDisplayTypeConstants ProjectionLineDisplay { get; set; }
        DimProjDisplayTypeConstants ProjectionLineDisplayForIntersectionPoint { get; set; }
        DimTextOrientationConstants TextOrientation { get; set; }
        bool TextAutoFillBackground { get; set; }
        bool AutoSuppressDiameter { get; set; }
        bool SuppressSymmetricDiameterSymbol { get; set; }
        DimSymbolPositionConstants SymbolPosition { get; set; }
        DimNTSTypeConstants NTSSymbol { get; set; }
        string HoleCalloutSimple { get; set; }
        string HoleCalloutCounterbore { get; set; }
        string HoleCalloutCounterdrill { get; set; }
        string HoleCalloutCountersink { get; set; }
        bool LineConnect { get; set; }
    }

    /// <summary>Graphic data of a dimension: its terminators (arrows) with their positions.</summary>
    public partial interface DisplayData
    {
        int GetTerminatorCount();
        void GetTerminatorAtIndex(int Index, ref DimTermTypeConstants Type, ref bool Flipped,
            ref double x, ref double y, ref double z, ref double xLeft, ref double yLeft, ref double zLeft,
            ref double xRight, ref double yRight, ref double zRight, ref double Size);
    }

    /// <summary>A named dimension style of a document (DraftDocument.DimensionStyles, ...).</summary>
    public partial interface DimensionStyle
    {
        string Name { get; }
        DimTermTypeConstants TerminatorType { get; set; }
    }

    [DefaultMember("Item")]
    public partial interface DimensionStyles : IEnumerable
    {
        int Count { get; }
        DimensionStyle Item(object Index);
    }
}

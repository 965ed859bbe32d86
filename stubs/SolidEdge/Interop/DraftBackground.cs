// Stand-in for Solid Edge (not rebuilt): interop members the DraftBackground tool and its
// helpers in SolidEdgeDraftVALRETIA (SEAttributes, SE_Teamcenter) call, beyond the shared files. Implementations: ../Model/DraftBackground.cs.
using System.Collections;
using System.Reflection;

namespace SolidEdgeFramework_VALRETIA
{
    public enum AttributeTypeConstants { seInteger = 1, seDouble = 2, seStringUnicode = 3 }

    /// <summary>The attribute sets of an element (element.AttributeSets, read late bound by SolidEdgeDraftVALRETIA's SEAttributes).</summary>
    [DefaultMember("Item")]
    public partial interface AttributeSets : IEnumerable
    {
        int Count { get; }
        AttributeSet Item(object Index);
        AttributeSet Add(string Name);
        bool IsAttributeSetPresent(string Name);
        void Remove(string Name);
    }

    [DefaultMember("Item")]
    public partial interface AttributeSet : IEnumerable
    {
        string SetName { get; }
        int Count { get; }
        SeAttribute Item(object Index);
        SeAttribute Add(string Name, AttributeTypeConstants Type);
        bool IsAttributePresent(string Name);
    }

    /// <summary>One attribute of a set (Solid Edge calls it Attribute; renamed to keep clear of System.Attribute).</summary>
    public partial interface SeAttribute
    {
        string Name { get; }
        object Value { get; set; }
    }

    public partial interface SolidEdgeTCE
    {
        /// <summary>Downloads a file of an item revision into the cache folder.</summary>
        void DownloadDocumentsFromServer(string ItemID, string ItemRevision, string FileName, string CachePath);
    }
}

namespace SolidEdgeFrameworkSupport_VALRETIA
{
    /// <summary>Font settings of a text box (TextBox.Edit).</summary>
    public partial interface TextEdit
    {
        string Name { get; set; }
        string Font { get; set; }
        double TextSize { get; set; }
        bool Bold { get; set; }
        bool Italic { get; set; }
        int Color { get; set; }
    }

    public partial interface TextBox
    {
        object AttributeSets { get; }
        int HorizontalAlignment { get; set; }
        int VerticalAlignment { get; set; }
        int TextControlType { get; set; }
        int BorderType { get; set; }
        int BorderLineColor { get; set; }
        int BorderLineStyle { get; set; }
        double BorderLineWidth { get; set; }
        double BorderOffset { get; set; }
        TextEdit Edit { get; }
    }

    /// <summary>Text style of a balloon (Balloon.Style; a DimStyle in Solid Edge, kept apart here from
    /// the dimension style of Interop/DimEdit.cs so neither implementation has to serve the other's members).</summary>
    public partial interface BalloonStyle
    {
        string Font { get; set; }
        int FontStyle { get; set; }
        double Height { get; set; }
        int DrivenColor { get; set; }
        bool TextAutoFillBackground { get; set; }
    }

    public partial interface Balloon
    {
        object AttributeSets { get; }
        DimCalloutTextWidthModeConstants CalloutTextWidthMode { get; set; }
        double CalloutTextWidth { get; set; }
        bool CalloutBorder { get; set; }
        double CalloutBorderHorizontalGap { get; set; }
        double CalloutBorderVerticalGap { get; set; }
        int CalloutHorizontalAlignment { get; set; }
        double CalloutTextAspectRatio { get; set; }
        double TextScale { get; set; }
        BalloonStyle Style { get; }
    }
}

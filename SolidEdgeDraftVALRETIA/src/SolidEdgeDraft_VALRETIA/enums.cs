/*
 * Integer enumerations shared with the COM server for paper size, paper unit and sheet section
 * type. Each TypeIdentifier pairs the enum with the library type by scope and name, and the values
 * cross the boundary as plain integers, so they must stay as listed.
 */
namespace SolidEdgeDraft_VALRETIA
{
    using System.Runtime.InteropServices;
    
    
    [TypeIdentifier("3E2B3BDC-F0B9-11D1-BDFD-080036B4D502", "SolidEdgeDraft_VALRETIA.PaperSizeConstants")]
    public enum PaperSizeConstants
    {
        
        /// <summary>
        /// Not a fixed size: with this value the changer also writes SheetWidth and SheetHeight,
        /// and SESheetModel compares width and height instead of the size constant.
        /// </summary>
        igCustomSheetSize = -2,
        
        igSameAsPrintSetup = -1,
        
        /// <summary>
        /// From 0 on, values come in Tall and Wide pairs of one size, an even value being Tall and
        /// the next odd value Wide.
        /// </summary>
        igEngFolioTall = 0,
        
        igEngFolioWide = 1,
        
        igEngLegalTall = 2,
        
        igEngLegalWide = 3,
        
        igEngExecutiveTall = 4,
        
        igEngExecutiveWide = 5,
        
        igEngStatementTall = 6,
        
        igEngStatementWide = 7,
        
        igEngCom10Tall = 8,
        
        igEngCom10Wide = 9,
        
        igEngMonarchTall = 10,
        
        igEngMonarchWide = 11,
        
        igAnsiATall = 12,
        
        igAnsiAWide = 13,
        
        igAnsiBTall = 14,
        
        igAnsiBWide = 15,
        
        igAnsiCTall = 16,
        
        igAnsiCWide = 17,
        
        igAnsiDTall = 18,
        
        igAnsiDWide = 19,
        
        igAnsiETall = 20,
        
        igAnsiEWide = 21,
        
        igAnsiArchDTall = 22,
        
        igAnsiArchDWide = 23,
        
        igAnsiArchETall = 24,
        
        igAnsiArchEWide = 25,
        
        igIsoA5Tall = 26,
        
        igIsoA5Wide = 27,
        
        igIsoA4Tall = 28,
        
        igIsoA4Wide = 29,
        
        igIsoA3Tall = 30,
        
        igIsoA3Wide = 31,
        
        igIsoA2Tall = 32,
        
        igIsoA2Wide = 33,
        
        igIsoA1Tall = 34,
        
        igIsoA1Wide = 35,
        
        igIsoA0Tall = 36,
        
        igIsoA0Wide = 37,
        
        igIsoB5Tall = 38,
        
        igIsoB5Wide = 39,
        
        igIsoB4Tall = 40,
        
        igIsoB4Wide = 41,
        
        igIsoC5Tall = 42,
        
        igIsoC5Wide = 43,
        
        igIsoDLTall = 44,
        
        igIsoDLWide = 45,
        
        igIsoQuatroTall = 46,
        
        igIsoQuatroWide = 47,
    }
    
    [TypeIdentifier("3E2B3BDC-F0B9-11D1-BDFD-080036B4D502", "SolidEdgeDraft_VALRETIA.PaperUnitConstants")]
    public enum PaperUnitConstants
    {
        
        /// <summary>
        /// Picks the tolerance SESheetModel uses for widths and heights: 0.00127 for inches, 0.0005
        /// for millimetres, 0.005 for centimetres.
        /// </summary>
        igUnitInches = 0,
        
        igUnitMillimeters = 1,
        
        igUnitCentimeters = 2,
    }
    
    [TypeIdentifier("3E2B3BDC-F0B9-11D1-BDFD-080036B4D502", "SolidEdgeDraft_VALRETIA.SheetSectionTypeConstants")]
    public enum SheetSectionTypeConstants
    {
        
        igUnknownSection = -1,
        
        /// <summary>
        /// The changer resizes only sheets reporting this section type and creates new backgrounds
        /// with igBackgroundSection.
        /// </summary>
        igWorkingSection = 0,
        
        igBackgroundSection = 1,
        
        igDrawingViewSection = 2,
        
        ig2dModelSection = 3,
        
        igBlockViewSection = 4,
    }
}

// Stand-in for Solid Edge (not rebuilt): the constants namespaces the product names
// (SolidEdgeConstants_VALRETIA, the global SolidEdgeConstants and SolidEdgeFramework names).
// Where the code compares with a literal number, the constant keeps that number.

namespace SolidEdgeConstants_VALRETIA
{
    /// <summary>Draft command ids (DraftBackground logs one as this type).</summary>
    public enum DetailCommandConstants { DetailFileSave = 32771, DetailFileSaveAs = 32772, DetailFilePrint = 32781, DetailFileClose = 32773 }
}

namespace SolidEdgeConstants
{
    /// <summary>Command types for Application.CreateCommand (LngSw): igModal = 1, igCommand = 2 as ToolsBase passes them.</summary>
    public enum SEFrameworkConstants { igModal = 1, igCommand = 2 }
}

namespace SolidEdgeConstants.SolidEdgeFramework
{
    /// <summary>Application.WindowState values (LngSw's WindowsFormHelper); minimized is 1 as ToolsBase compares.</summary>
    public enum WindowState { igWinStateNoState = 0, igWinStateMinimized = 1, igWinStateFullScreen = 2 }
}

namespace SolidEdgeFramework
{
    /// <summary>Placeholder: DraftBackground, DrawingFinder and LngSw import the namespace SolidEdgeFramework and use nothing from it.</summary>
    public static partial class SolidEdgeFrameworkInfo { }
}

// Stand-in for Solid Edge (not rebuilt): interop namespace SolidEdgeFramework_VALRETIA, only the
// members the product calls. Implementations: ../Model (namespace SEStandIn). Other parts add the
// members they call in Interop/<Part>.cs (interfaces are partial); grep before adding.
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.InteropServices;

namespace SolidEdgeFramework_VALRETIA
{
    // ---------------------------------------------------------------- enums
    public enum DocumentTypeConstants
    {
        igUnknownDocument = 0, igPartDocument = 1, igDraftDocument = 2, igAssemblyDocument = 3,
        igSheetMetalDocument = 4, igWeldmentDocument = 6, igWeldmentAssemblyDocument = 7,
        igSyncPartDocument = 8, igSyncSheetMetalDocument = 9, igSyncAssemblyDocument = 10,
    }
    public enum SeConnectMode { seConnectAtStartup = 0, seConnectByUser = 1, seConnectExternally = 2, seConnectAtStartUp = 0 }
    public enum SeDisconnectMode { seDisconnectAtShutdown = 0, seDisconnectByUser = 1, seDisconnectExternally = 2 }
    public enum ShortCutMenuContextConstants { seShortCutForGraphicLocate = 0, seShortCutForEdgeBar = 1, seShortCutForView = 2, seShortCutForFeaturePathFinder = 3, seShortCutForCommandBar = 4 }
    public enum SeControlType { seControlTypeCommandButton = 1 }
    public enum SeUpdateMenuItemFlags { seCmdActive_Enabled = 1, seCmdActive_Checked = 2, seCmdActive_ChangeText = 4, seUpdateMenuItemTextDefined = 4 }
    /// <summary>Window state of the application; ToolsBase compares Application.WindowState with 1 (minimized).</summary>
    public enum WindowState { WdwStateNormal = 0, WdwStateMinimize = 1, WdwStateMaximize = 2 }
    public enum SeWindowState { seWindowStateNormal = 0, seWindowStateMinimized = 1, seWindowStateMaximized = 2 }
    /// <summary>Command types for Application.CreateCommand: ToolsBase uses 2 (interactive) and 1 (run and terminate).</summary>
    public enum SeCmdType { igCommandFormShow = 1, igCommandTerminateType = 1, igCommandInteractive = 2 }
    public enum DocumentStatus { igStatusAvailable = 0, igStatusInWork = 1, igStatusInReview = 2, igStatusReleased = 3, igStatusBaselined = 4, igStatusObsolete = 5, sedNotApplicable = 6, sedCheckedOut = 7 }
    public enum ObjectType { igDimension = 488188096, igBalloon = -768828720, igTextBox = 1330271344, igDrawingView = -1454706112, igOccurrence = 1052048 }
    public enum KeyPointType { igKeyPointStart = 1, igKeyPointEnd = 2, igKeyPointMiddle = 4, igKeyPointCenter = 8, igKeyPointNonEndpoint = 16 }

    // ---------------------------------------------------------------- event delegates
    public delegate void ISEApplicationEvents_AfterActiveDocumentChangeEventHandler(object theDocument);
    public delegate void ISEApplicationEvents_AfterCommandRunEventHandler(int theCommandID);
    public delegate void ISEApplicationEvents_AfterDocumentSaveEventHandler(object theDocument);
    public delegate void ISEApplicationEvents_AfterEnvironmentActivateEventHandler(object theEnvironment);
    public delegate void ISEApplicationEvents_BeforeCommandRunEventHandler(int theCommandID);
    public delegate void ISEApplicationEvents_BeforeDocumentPrintEventHandler(object theDocument, int hDC, ref double ModelToDC, ref int Rect);
    public delegate void ISEApplicationEvents_BeforeDocumentSaveEventHandler(object theDocument);

    public delegate void ISECommandEvents_ActivateEventHandler();
    public delegate void ISECommandEvents_DeactivateEventHandler();
    public delegate void ISECommandEvents_TerminateEventHandler();
    public delegate void ISECommandEvents_IdleEventHandler(int lCount, ref bool pbMore);
    public delegate void ISECommandEvents_KeyPressEventHandler(ref short KeyAscii);

    public delegate void ISEMouseEvents_MouseDownEventHandler(short sButton, short sShift, double dX, double dY, double dZ, object pWindowDispatch, int lKeyPointType, object pGraphicDispatch);
    public delegate void ISEMouseEvents_MouseClickEventHandler(short sButton, short sShift, double dX, double dY, double dZ, object pWindowDispatch, int lKeyPointType, object pGraphicDispatch);
    public delegate void ISEMouseEvents_MouseDragEventHandler(short sButton, short sShift, double dX, double dY, double dZ, object pWindowDispatch, short DragState, int lKeyPointType, object pGraphicDispatch);

    // ---------------------------------------------------------------- application
    public partial interface Application
    {
        string Name { get; }
        string Version { get; }
        bool Visible { get; set; }
        bool DisplayAlerts { get; set; }
        object ApplicationEvents { get; }
        Documents Documents { get; }
        object ActiveDocument { get; }
        DocumentTypeConstants ActiveDocumentType { get; }
        string ActiveEnvironment { get; }
        Environments Environments { get; }
        object ActiveWindow { get; }
        string StatusBar { get; set; }
        int WindowState { get; set; }
        int hWnd { get; }
        string Caption { get; set; }
        string Path { get; }
        SolidEdgeTCE SolidEdgeTCE { get; }
        Command CreateCommand(int CmdFlags);
        object FindWhereUsedDocuments(string Filename, object SearchFolders, bool IncludeSubFolders, object FileExtensions);
        void Get_Set_UseBiDM_SEOption(bool bGet, ref bool bValue);
        void DoIdle();
        MatTable GetMaterialTable();
        void StartCommand(object CommandID);
    }

    public partial interface ISEApplicationEvents_Event
    {
        event ISEApplicationEvents_AfterActiveDocumentChangeEventHandler AfterActiveDocumentChange;
        event ISEApplicationEvents_AfterCommandRunEventHandler AfterCommandRun;
        event ISEApplicationEvents_AfterDocumentSaveEventHandler AfterDocumentSave;
        event ISEApplicationEvents_AfterEnvironmentActivateEventHandler AfterEnvironmentActivate;
        event ISEApplicationEvents_BeforeCommandRunEventHandler BeforeCommandRun;
        event ISEApplicationEvents_BeforeDocumentPrintEventHandler BeforeDocumentPrint;
        event ISEApplicationEvents_BeforeDocumentSaveEventHandler BeforeDocumentSave;
    }

    [DefaultMember("Item")]
    public partial interface Documents : IEnumerable
    {
        int Count { get; }
        object Application { get; }
        object Item(object Index);
        object Open(string Filename, object DocRelationAutoServer = null, object AltPath = null, object RecognizeFeaturesIfPartTemplate = null, object RevisionRuleOption = null, object StopFileOpenIfRevisionRuleNotApplicable = null);
        object Add(string ProgID = null, object TemplateDoc = null);
        void Close();
    }

    /// <summary>What every document answers (draft, assembly, part, sheet metal).</summary>
    public partial interface SolidEdgeDocument
    {
        string Name { get; }
        string FullName { get; }
        string Path { get; }
        DocumentTypeConstants Type { get; }
        Application Application { get; }
        object Parent { get; }
        object Properties { get; }
        object SummaryInfo { get; }
        DocumentStatus Status { get; set; }
        bool ReadOnly { get; }
        bool Dirty { get; set; }
        object Windows { get; }
        /// <summary>The document's DimensionStyles (every document type has them).</summary>
        object DimensionStyles { get; }
        void Save();
        void Close(object SaveChanges = null, object SaveAsFileName = null, object RouteWorkbook = null);
        void Activate();
        void GetGlobalParameter(object Parameter, ref object Value);
    }

    [DefaultMember("Item")]
    public partial interface PropertySets : IEnumerable
    {
        int Count { get; }
        Properties Item(object Index);
        void Save();
    }

    [DefaultMember("Item")]
    public partial interface Properties : IEnumerable
    {
        int Count { get; }
        string Name { get; }
        Property Item(object Index);
        Property Add(object Name, object Value);
        void Save();
    }

    public partial interface Property
    {
        string Name { get; }
        object Value { get; set; }
        int Type { get; }
        void Delete();
    }

    public partial interface SummaryInfo
    {
        string Title { get; set; }
        string Subject { get; set; }
        string Author { get; set; }
        string Keywords { get; set; }
        string Comments { get; set; }
        string LastSavedBy { get; }
        string DocumentNumber { get; set; }
        string RevisionNumber { get; set; }
        string ProjectName { get; set; }
    }

    // ---------------------------------------------------------------- environments and buttons
    [DefaultMember("Item")]
    public partial interface Environments : IEnumerable
    {
        int Count { get; }
        Environment Item(object Index);
    }

    public partial interface Environment
    {
        string Name { get; }
        string CATID { get; }
        string Caption { get; }
        CommandBars CommandBars { get; }
    }

    public partial interface CommandBars : IEnumerable
    {
        int Count { get; }
        CommandBarButton FindControl(object Type = null, object Id = null, object Tag = null, object Visible = null);
    }

    public partial interface CommandBarButton
    {
        int Id { get; }
        string Caption { get; set; }
        string TooltipText { get; set; }
        object Style { get; set; }
        string HelpFile { get; set; }
        int HelpContextId { get; set; }
        bool Enabled { get; set; }
        void LoadFace(string Filename);
    }

    // ---------------------------------------------------------------- add-in
    public partial interface AddIn
    {
        object Application { get; }
        string Description { get; set; }
        int GuiVersion { get; set; }
        string GUID { get; }
        string ProgID { get; }
        bool Connect { get; set; }
        bool Visible { get; set; }
        object Object { get; set; }
    }
    public partial interface ISEAddIn : AddIn { }
    public partial interface ISEAddInEx : ISEAddIn
    {
        void SetAddInInfo(int nInstanceHandle, string EnvCatID, string CategoryName, int nIDColorBitmapMedium, int nIDColorBitmapLarge, int nIDMonochromeBitmapMedium, int nIDMonochromeBitmapLarge, int nNumberOfCommands, object CommandNames, object CommandIDs);
        CommandBarButton AddCommandBarButton(string EnvCatID, string CommandBarName, int nCommandID);
    }
    public partial interface ISEAddInEx2 : ISEAddInEx { }
    public partial interface ISolidEdgeBar { }
    public partial interface ISolidEdgeBarEx : ISolidEdgeBar { }
    public partial interface ISolidEdgeBarEx2 : ISolidEdgeBarEx { }

    /// <summary>What the host calls on an add-in.</summary>
    [Guid("3E2B3BE1-F0B9-11D1-BDFD-080036B4D502")]
    public partial interface ISolidEdgeAddIn
    {
        void OnConnection(object Application, SeConnectMode ConnectMode, AddIn AddInInstance);
        void OnConnectToEnvironment(string EnvCatID, object pEnvironmentDispatch, bool bFirstTime);
        void OnDisconnection(SeDisconnectMode DisconnectMode);
    }

    [Guid("DA7E2E3B-2A1C-4E49-8D3D-83C8B36E9A51")]
    public partial interface ISEAddInEventsEx
    {
        void OnCommand(int CommandID);
        void OnCommandUpdateUI(int CommandID, ref int CmdFlags, ref string MenuItemText, ref int BitmapID);
        void OnCommandHelp(int hFrameWnd, int HelpCommandID, int CommandID);
        void OnCommand0(int CommandID);
        void OnCommandUpdateUI0(int CommandID, ref int CmdFlags, ref string MenuItemText, ref int BitmapID);
        void OnCommandHelp0(int hFrameWnd, int HelpCommandID, int CommandID);
        void OnCommandOnLineHelp(int HelpCommandID, int CommandID, ref string HelpURL);
    }

    /// <summary>The connection point the add-in advises with; its GUID is the connection-point id.</summary>
    [Guid("5A2C1F45-0E0D-4E6D-9C15-3B0F6A9B7C21")]
    public partial interface ISEAddInEventsEx2
    {
        void OnCommand(int CommandID, ShortCutMenuContextConstants Context, DocumentTypeConstants ActiveDocumentType, object pActiveDocument, object pActiveWindow, object pActiveSelectSet);
        void OnCommandUpdateUI(int CommandID, ShortCutMenuContextConstants Context, DocumentTypeConstants ActiveDocumentType, object pActiveDocument, object pActiveWindow, object pActiveSelectSet, ref int CommandFlags, ref string MenuItemText, ref int BitmapID);
        void OnCommandHelp(int hFrameWnd, int HelpCommandID, int CommandID);
        void OnCommandOnLineHelp(int HelpCommandID, int CommandID, ref string HelpURL);
    }

    // ---------------------------------------------------------------- commands and mouse
    public partial interface ISECommandEvents_Event
    {
        event ISECommandEvents_ActivateEventHandler Activate;
        event ISECommandEvents_DeactivateEventHandler Deactivate;
        event ISECommandEvents_TerminateEventHandler Terminate;
        event ISECommandEvents_IdleEventHandler Idle;
        event ISECommandEvents_KeyPressEventHandler KeyPress;
    }

    public partial interface Command : ISECommandEvents_Event
    {
        void Start();
        bool Done { get; set; }
        Mouse Mouse { get; }
        object Window { get; }
        object Application { get; }
    }

    public partial interface ISECommandEx : Command
    {
        void BeginUndoTransaction(string Name);
    }

    public partial interface ISEMouseEvents_Event
    {
        event ISEMouseEvents_MouseDownEventHandler MouseDown;
        event ISEMouseEvents_MouseClickEventHandler MouseClick;
        event ISEMouseEvents_MouseDragEventHandler MouseDrag;
    }

    public partial interface Mouse : ISEMouseEvents_Event
    {
        double LastDownEventX { get; }
        double LastDownEventY { get; }
        double LastDownEventZ { get; }
        int WindowTypes { get; set; }
        int LocateMode { get; set; }
        void ClearLocateFilter();
        void AddToLocateFilter(int Filter);
    }

    // ---------------------------------------------------------------- Teamcenter (never connected here)
    public partial interface SolidEdgeTCE
    {
        void GetTeamCenterMode(out bool bTeamCenterMode);
        void GetDocumentUID(string bstrFileName, out string ItemID, out string ItemRevision);
        int IsTeamCenterFileCheckedOut(string bstrFileName);
        void GetListOfFilesFromTeamcenterServer(string ItemID, string ItemRevision, out object ListOfFiles, out int NumberOfFiles);
        void GetDatasetNameFromCookie(string bstrFileName, out string DatasetName);
        string GetPDMCachePath();
    }

    // ---------------------------------------------------------------- misc
    public partial interface MatTable
    {
        void GetCurrentGageName(object pDocument, out string bstrGageName);
    }

    [DefaultMember("Item")]
    public partial interface Layers : IEnumerable
    {
        int Count { get; }
        Layer Item(object Index);
        Layer Add(string Name);
        Layer LookupByName(string Name);
    }

    public partial interface Layer
    {
        string Name { get; set; }
        bool Show { get; set; }
        bool Locatable { get; set; }
        bool IsEmpty { get; }
        void Activate();
        void Delete();
        void HideInContext(object Sheet);
        void ShowInContext(object Sheet);
    }

    [DefaultMember("Item")]
    public partial interface SelectSet : IEnumerable
    {
        int Count { get; }
        object Item(object Index);
        void Add(object Dispatch);
        void Remove(object Index);
    }

    public partial interface Window
    {
        string Caption { get; }
        object SelectSet { get; }
        bool ShowDimensions { get; set; }
        int hWnd { get; }
    }
}

namespace SolidEdgeFramework_VALRETIA.SeConstants
{
    /// <summary>Placeholder: Licensing imports this namespace and uses nothing from it.</summary>
    public static partial class SeConstantsInfo { }
}

namespace SolidEdgeFramework_VALRETIA.SolidEdgeConstants
{
    /// <summary>Application.WindowState values (LngSw's CommandHandler; ToolsBase compares with 1 = minimized).</summary>
    public enum WindowState { igWinStateNoState = 0, igWinStateMinimized = 1, igWinStateFullScreen = 2 }
}

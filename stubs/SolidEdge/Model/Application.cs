// Stand-in for Solid Edge (not rebuilt): the in-memory application (SEStandIn.Application) with its
// events, environments, commands, mouse, Teamcenter (never connected) and material table.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using FW = SolidEdgeFramework_VALRETIA;

namespace SEStandIn
{
    public partial class Application : FW.Application
    {
        public Application()
        {
            Events = new ApplicationEvents();
            DocumentsList = new Documents(this);
            EnvironmentsList = new Environments(this);
            TCE = new SolidEdgeTCE();
            Visible = true;
            DisplayAlerts = true;
            StatusBar = "";
            Caption = "Solid Edge (stand-in)";
        }

        public ApplicationEvents Events { get; private set; }
        public Documents DocumentsList { get; private set; }
        public Environments EnvironmentsList { get; private set; }
        public SolidEdgeTCE TCE { get; private set; }
        public Document ActiveDoc { get; private set; }
        /// <summary>The command started last and not yet done (the one a pick goes to).</summary>
        public Command RunningCommand { get; internal set; }
        /// <summary>Set by the host to its main window handle.</summary>
        public int MainWindowHandle { get; set; }
        /// <summary>Written on every StatusBar change (the host shows or prints it).</summary>
        public event Action<string> StatusBarChanged;
        /// <summary>Log of what happened (the host prints it).</summary>
        public event Action<string> Log;
        internal void Say(string text) { if (Log != null) Log(text); }

        public string Name { get { return "Solid Edge"; } }
        public string Version { get { return Settings.Version; } }
        /// <summary>
        /// Only stored here, where in Solid Edge setting it shows or hides the main window.
        /// </summary>
        public bool Visible { get; set; }
        public bool DisplayAlerts { get; set; }
        public object ApplicationEvents { get { return Events; } }
        public FW.Documents Documents { get { return DocumentsList; } }
        public object ActiveDocument { get { return ActiveDoc; } }
        public FW.DocumentTypeConstants ActiveDocumentType
        {
            get { return ActiveDoc == null ? FW.DocumentTypeConstants.igUnknownDocument : ActiveDoc.Type; }
        }
        public string ActiveEnvironment { get { return ActiveEnv.Name; } }
        public Environment ActiveEnv { get { return EnvironmentsList.ForDocument(ActiveDoc); } }
        public FW.Environments Environments { get { return EnvironmentsList; } }
        public object ActiveWindow { get { return ActiveDoc == null ? null : ActiveDoc.WindowObject; } }

        string _statusBar;
        public string StatusBar
        {
            get { return _statusBar; }
            set { _statusBar = value ?? ""; if (StatusBarChanged != null) StatusBarChanged(_statusBar); }
        }
        /// <summary>
        /// Only stored here, so nothing is minimized or maximized, where Solid Edge applies the new
        /// state to its main window.
        /// </summary>
        public int WindowState { get; set; }
        public int hWnd { get { return MainWindowHandle; } }
        public string Caption { get; set; }
        public string Path { get { return Settings.InstallPath; } }
        public FW.SolidEdgeTCE SolidEdgeTCE { get { return TCE; } }

        public FW.Command CreateCommand(int CmdFlags)
        {
            Say("CreateCommand(" + CmdFlags + ")");
            return new Command(this, CmdFlags);
        }

        /// <summary>Paths of the documents (.asm .dft files in the folders) whose XML links to Filename (resolved against their folder); a non-array (null) when none.</summary>
        public object FindWhereUsedDocuments(string Filename, object SearchFolders, bool IncludeSubFolders, object FileExtensions)
        {
            var dirs = new List<string>();
            if (SearchFolders is string) dirs.Add((string)SearchFolders);
            else if (SearchFolders is IEnumerable) foreach (var d in (IEnumerable)SearchFolders) if (d != null) dirs.Add(d.ToString());
            var exts = new List<string>();
            if (FileExtensions is string) exts.Add((string)FileExtensions);
            else if (FileExtensions is IEnumerable) foreach (var e in (IEnumerable)FileExtensions) if (e != null) exts.Add(e.ToString());
            if (exts.Count == 0) exts.AddRange(new[] { ".asm", ".dft" });
            string target = Document.Norm(Filename);
            var found = new List<object>();
            foreach (var dir in dirs)
            {
                if (!System.IO.Directory.Exists(dir)) continue;
                foreach (var f in System.IO.Directory.GetFiles(dir, "*", IncludeSubFolders ? System.IO.SearchOption.AllDirectories : System.IO.SearchOption.TopDirectoryOnly))
                {
                    string ext = System.IO.Path.GetExtension(f);
                    if (!exts.Any(x => string.Equals(x.TrimStart('*'), ext, StringComparison.OrdinalIgnoreCase) || string.Equals("." + x.TrimStart('*', '.'), ext, StringComparison.OrdinalIgnoreCase))) continue;
                    try
                    {
                        if (Document.ReferencedFiles(f).Any(r => string.Equals(Document.Norm(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(f), r)), target, StringComparison.OrdinalIgnoreCase)))
                            found.Add(f);
                    }
                    catch (Exception) { }
                }
            }
            return found.Count == 0 ? null : (object)found.ToArray();
        }

        /// <summary>Managed mode (Teamcenter): never here.</summary>
        public void Get_Set_UseBiDM_SEOption(bool bGet, ref bool bValue) { if (bGet) bValue = false; }
        public void DoIdle() { if (RunningCommand != null) RunningCommand.RaiseIdle(); }
        public FW.MatTable GetMaterialTable() { return new MatTable(); }
        /// <summary>
        /// Solid Edge would run its own command with this id, but here only the log line is written
        /// and no command events are raised.
        /// </summary>
        public void StartCommand(object CommandID) { Say("StartCommand(" + CommandID + ") (Solid Edge command, nothing done)"); }

        /// <summary>Makes a document the active one and raises the change and environment events.</summary>
        public void Activate(Document doc)
        {
            if (ActiveDoc == doc) return;
            ActiveDoc = doc;
            Say("Active document: " + (doc == null ? "(none)" : doc.FullName) + ", environment " + ActiveEnvironment);
            Events.RaiseAfterActiveDocumentChange(doc);
            Events.RaiseAfterEnvironmentActivate(ActiveEnv);
        }

        /// <summary>A person picks an element for the running command: Mouse MouseDown, MouseClick with the element as graphic.</summary>
        public bool Pick(object element, double x, double y, double z, short button = 1, short shift = 0)
        {
            if (ActiveDoc != null) ActiveDoc.WindowObject.SelectSetList.Select(element);
            if (RunningCommand == null || RunningCommand.Finished) { Say("Pick " + element + ": no running command"); return false; }
            Say("Pick " + element + " at (" + x + ", " + y + ", " + z + ") for the running command");
            var cmd = RunningCommand;
            cmd.Dispatch(() => cmd.MouseObject.RaisePick(button, shift, x, y, z, ActiveDoc == null ? null : ActiveDoc.WindowObject, element));
            cmd.RaiseIdle();
            return true;
        }
    }

    public partial class ApplicationEvents : FW.ISEApplicationEvents_Event
    {
        public event FW.ISEApplicationEvents_AfterActiveDocumentChangeEventHandler AfterActiveDocumentChange;
        public event FW.ISEApplicationEvents_AfterCommandRunEventHandler AfterCommandRun;
        public event FW.ISEApplicationEvents_AfterDocumentSaveEventHandler AfterDocumentSave;
        public event FW.ISEApplicationEvents_AfterEnvironmentActivateEventHandler AfterEnvironmentActivate;
        public event FW.ISEApplicationEvents_BeforeCommandRunEventHandler BeforeCommandRun;
        public event FW.ISEApplicationEvents_BeforeDocumentPrintEventHandler BeforeDocumentPrint;
        public event FW.ISEApplicationEvents_BeforeDocumentSaveEventHandler BeforeDocumentSave;

        public void RaiseAfterActiveDocumentChange(object d) { var h = AfterActiveDocumentChange; if (h != null) h(d); }
        public void RaiseAfterCommandRun(int id) { var h = AfterCommandRun; if (h != null) h(id); }
        public void RaiseBeforeCommandRun(int id) { var h = BeforeCommandRun; if (h != null) h(id); }
        public void RaiseAfterDocumentSave(object d) { var h = AfterDocumentSave; if (h != null) h(d); }
        public void RaiseBeforeDocumentSave(object d) { var h = BeforeDocumentSave; if (h != null) h(d); }
        public void RaiseAfterEnvironmentActivate(object e) { var h = AfterEnvironmentActivate; if (h != null) h(e); }
    }

    // ------------------------------------------------------------------ environments
    [System.Reflection.DefaultMember("Item")]
    public partial class Environments : FW.Environments
    {
        /// <summary>Name and CATID of the environments (CATIDs as the add-in defines them).</summary>
        public static readonly string[,] Known =
        {
            { "Application", "{26618394-09D6-11d1-BA07-080036230602}" },
            { "Part", "{26618396-09D6-11d1-BA07-080036230602}" },
            { "DMPart", "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}" },
            { "Assembly", "{26618395-09D6-11d1-BA07-080036230602}" },
            { "DMAssembly", "{2C3C2A72-3A4A-471d-98B5-E3A8CFA4A2BF}" },
            { "SheetMetal", "{26618398-09D6-11D1-BA07-080036230602}" },
            { "DMSheetMetal", "{9CBF2809-FF80-4dbc-98F2-B82DABF3530F}" },
            { "Sketch", "{0DDABC90-125E-4cfe-9CB7-DC97FB74CCF4}" },
            { "3DSketch", "{07F05BA4-18CD-4B87-8E2F-49864E71B41F}" },
            { "Detail", "{08244193-B78D-11D2-9216-00C04F79BE98}" },
            { "DrawingViewEdit", "{8DBC3B5F-02D6-4241-BE96-B12EAF83FAE6}" },
            { "Layout", "{F6031120-7D99-48a7-95FC-EEE8038D7996}" },
            { "EditBlockView", "{892A1CDA-12AE-4619-BB69-C5156C929832}" },
            { "EditBlockInPlace", "{308A1927-CDCE-4b92-B654-241362608CDE}" },
        };

        readonly List<Environment> _all;
        public Environments(Application app)
        {
            _all = new List<Environment>();
            for (int i = 0; i < Known.GetLength(0); i++) _all.Add(new Environment(app, Known[i, 0], Known[i, 1].ToLowerInvariant()));
        }
        public List<Environment> All { get { return _all; } }

        public int Count { get { return _all.Count; } }
        /// <summary>By 1-based index, by name or by CATID.</summary>
        public FW.Environment Item(object Index)
        {
            if (Index is string)
            {
                string s = (string)Index;
                var e = _all.FirstOrDefault(x => string.Equals(x.Name, s, StringComparison.OrdinalIgnoreCase) || string.Equals(x.CATID, s, StringComparison.OrdinalIgnoreCase));
                if (e == null) throw new ArgumentException("No environment " + s);
                return e;
            }
            return _all[Convert.ToInt32(Index) - 1];
        }
        public IEnumerator GetEnumerator() { return _all.GetEnumerator(); }

        public Environment ForDocument(Document doc)
        {
            string name = "Application";
            if (doc != null) name = doc.EnvironmentName;
            return (Environment)Item(name);
        }
    }

    public partial class Environment : FW.Environment
    {
        readonly Application _app;
        public Environment(Application app, string name, string catid)
        {
            _app = app; Name = name; CATID = catid; Bars = new CommandBars(this);
        }
        public string Name { get; private set; }
        public string CATID { get; private set; }
        public string Caption { get { return Name; } }
        public CommandBars Bars { get; private set; }
        public FW.CommandBars CommandBars { get { return Bars; } }
        /// <summary>Buttons add-ins put on this environment (AddIn.AddCommandBarButton).</summary>
        public List<CommandBarButton> Buttons { get { return Bars.Buttons; } }
        public override string ToString() { return Name + " " + CATID; }
    }

    public partial class CommandBars : FW.CommandBars
    {
        public CommandBars(Environment env) { Environment = env; Buttons = new List<CommandBarButton>(); }
        public Environment Environment { get; private set; }
        public List<CommandBarButton> Buttons { get; private set; }
        /// <summary>
        /// Counts only the distinct bar names that add-ins put buttons on, so Solid Edge's own
        /// command bars are not counted and an environment without add-in buttons gives 0.
        /// </summary>
        public int Count { get { return Buttons.Select(b => b.Group).Distinct().Count(); } }
        public FW.CommandBarButton FindControl(object Type = null, object Id = null, object Tag = null, object Visible = null)
        {
            // Only Id is matched, and only add-in buttons are searched; Type, Tag and Visible are
            // ignored, and with no Id the first button comes back, where Solid Edge filters on
            // each criterion given.
            return Buttons.FirstOrDefault(b => Id == null || b.Id == Convert.ToInt32(Id));
        }
        public IEnumerator GetEnumerator() { return Buttons.GetEnumerator(); }
    }

    public partial class CommandBarButton : FW.CommandBarButton
    {
        public CommandBarButton(AddIn addIn, string catid, string group, int id)
        {
            AddIn = addIn; CATID = catid; Group = group; Id = id; Caption = ""; TooltipText = ""; HelpFile = ""; Enabled = true;
        }
        public AddIn AddIn { get; private set; }
        public string CATID { get; private set; }
        public string Group { get; private set; }
        public int Id { get; private set; }
        public string Caption { get; set; }
        public string TooltipText { get; set; }
        /// <summary>The command text given to SetAddInInfo (name, caption, tooltip ... separated by line feeds).</summary>
        public string CommandText { get; set; }
        public object Style { get; set; }
        public string HelpFile { get; set; }
        public int HelpContextId { get; set; }
        public bool Enabled { get; set; }
        /// <summary>
        /// Does nothing here, where in Solid Edge it loads the button's image from the file.
        /// </summary>
        public void LoadFace(string Filename) { }
        public override string ToString() { return Id + " " + (string.IsNullOrEmpty(Caption) ? CommandText : Caption) + " [" + Group + "]"; }
    }

    // ------------------------------------------------------------------ commands
    public partial class Command : FW.ISECommandEx
    {
        readonly Application _app;
        public Command(Application app, int type) { _app = app; CommandType = type; MouseObject = new Mouse(); }

        public Mouse MouseObject { get; private set; }
        public bool Finished { get; private set; }

        public event FW.ISECommandEvents_ActivateEventHandler Activate;
        public event FW.ISECommandEvents_DeactivateEventHandler Deactivate;
        public event FW.ISECommandEvents_TerminateEventHandler Terminate;
        public event FW.ISECommandEvents_IdleEventHandler Idle;
        public event FW.ISECommandEvents_KeyPressEventHandler KeyPress;

        /// <summary>Raises Activate; the command is then the running one (picks go to its Mouse).</summary>
        public void Start()
        {
            if (_app.RunningCommand != null && _app.RunningCommand != this && !_app.RunningCommand.Finished)
                _app.RunningCommand.Done = true;
            _app.RunningCommand = this;
            _app.Say("Command started (type " + CommandType + "): Activate");
            Dispatch(() => { var h = Activate; if (h != null) h(); });
        }

        int _depth;
        bool _done;
        /// <summary>
        /// Runs one event of this command. Done set inside an event ends the command after the event
        /// returns (as in Solid Edge); set outside an event it ends the command at once.
        /// </summary>
        public void Dispatch(Action raise)
        {
            _depth++;
            try { raise(); }
            finally { _depth--; if (_depth == 0 && _done && !Finished) Finish(); }
        }

        /// <summary>Setting True ends the command: Deactivate, then Terminate.</summary>
        public bool Done
        {
            get { return _done; }
            set
            {
                if (!value || _done) { _done = value; return; }
                _done = true;
                if (_depth == 0) Finish();
            }
        }

        void Finish()
        {
            Finished = true;
            if (_app.RunningCommand == this) _app.RunningCommand = null;
            _app.Say("Command done: Terminate");
            var d = Deactivate; if (d != null) d();
            var t = Terminate; if (t != null) t();
        }

        public FW.Mouse Mouse { get { return MouseObject; } }
        public object Window { get { return _app.ActiveWindow; } }
        public object Application { get { return _app; } }
        public int CommandType { get; private set; }
        public void BeginUndoTransaction(string Name) { _app.Say("BeginUndoTransaction " + Name); }

        /// <summary>Idle as Solid Edge sends it while the command waits (the host calls it on a timer and after each pick).</summary>
        public void RaiseIdle(int count = 1)
        {
            if (Finished) return;
            Dispatch(() => { var h = Idle; bool more = false; if (h != null) h(count, ref more); });
        }
        public void RaiseKeyPress(short key) { Dispatch(() => { var h = KeyPress; if (h != null) h(ref key); }); }
    }

    public partial class Mouse : FW.Mouse
    {
        public event FW.ISEMouseEvents_MouseDownEventHandler MouseDown;
        public event FW.ISEMouseEvents_MouseClickEventHandler MouseClick;
        public event FW.ISEMouseEvents_MouseDragEventHandler MouseDrag;

        public double LastDownEventX { get; private set; }
        public double LastDownEventY { get; private set; }
        public double LastDownEventZ { get; private set; }
        public int WindowTypes { get; set; }
        public int LocateMode { get; set; }
        /// <summary>
        /// The filter, LocateMode and WindowTypes are only stored; Pick hands any element to
        /// MouseDown and MouseClick, where Solid Edge locates only elements that the filter allows.
        /// </summary>
        public List<int> LocateFilter = new List<int>();
        public void ClearLocateFilter() { LocateFilter.Clear(); }
        public void AddToLocateFilter(int Filter) { LocateFilter.Add(Filter); }

        /// <summary>A pick: MouseDown, MouseClick with the picked object as graphic (the events the tools observe).</summary>
        public void RaisePick(short button, short shift, double x, double y, double z, object window, object graphic)
        {
            // The key point type is always 0 here, where Solid Edge reports the type of the key
            // point found at the pick.
            int kp = 0;
            LastDownEventX = x; LastDownEventY = y; LastDownEventZ = z;
            var dn = MouseDown; if (dn != null) dn(button, shift, x, y, z, window, kp, graphic);
            var cl = MouseClick; if (cl != null) cl(button, shift, x, y, z, window, kp, graphic);
        }
    }

    // ------------------------------------------------------------------ Teamcenter, materials
    /// <summary>Teamcenter is not to be had: always "not connected", no files, nothing checked out.</summary>
    public partial class SolidEdgeTCE : FW.SolidEdgeTCE
    {
        public void GetTeamCenterMode(out bool bTeamCenterMode) { bTeamCenterMode = false; }
        public void GetDocumentUID(string bstrFileName, out string ItemID, out string ItemRevision) { ItemID = ""; ItemRevision = ""; }
        public int IsTeamCenterFileCheckedOut(string bstrFileName) { return 0; }
        public void GetListOfFilesFromTeamcenterServer(string ItemID, string ItemRevision, out object ListOfFiles, out int NumberOfFiles) { ListOfFiles = new string[0]; NumberOfFiles = 0; }
        public void GetDatasetNameFromCookie(string bstrFileName, out string DatasetName) { DatasetName = ""; }
        public string GetPDMCachePath() { return ""; }
    }

    /// <summary>Material table: the gage is the document's property "Sheet Metal Gage" (PropertySet MechanicalModeling).</summary>
    public partial class MatTable : FW.MatTable
    {
        public void GetCurrentGageName(object pDocument, out string bstrGageName)
        {
            var d = pDocument as Document; bstrGageName = d == null ? "" : Convert.ToString(d.GetPropertyValue("MechanicalModeling", "Sheet Metal Gage") ?? "");
        }
    }
}

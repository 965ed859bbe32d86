// Stand-in for Solid Edge (not rebuilt): the host's part and no more. Creates the in-memory application,
// creates the add-in by its ProgId (VALRETIATools.Addin, found in ToolsAddin.dll next to this program),
// calls OnConnection / OnConnectToEnvironment, shows the buttons the add-in registered, opens and saves
// documents, runs a button (OnCommand, OnCommandUpdateUI), lets a person pick an element of the active
// document for the running command (its Mouse events), shows the status bar and calls OnDisconnection
// on close. Command-line switches do the same without clicks and print what happened (see Usage).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using FW = SolidEdgeFramework_VALRETIA;
using FW_A = SolidEdgeAssembly_VALRETIA;

namespace SEStandIn.Host
{
    /// <summary>The application plus the loaded add-in; used by the window and by the switches.</summary>
    public class HostSession
    {
        public const string AddInProgId = "VALRETIATools.Addin";
        public Application App { get; private set; }
        public AddIn AddInObject { get; private set; }
        public FW.ISolidEdgeAddIn AddIn { get; private set; }
        public bool Connected { get; private set; }
        public Action<string> Out = Console.WriteLine;

        public HostSession()
        {
            App = new Application();
            App.Log += s => Out("[SE] " + s);
            App.StatusBarChanged += s => Out("[SE] Status bar: " + s);
        }

        /// <summary>Finds the type with ProgId VALRETIATools.Addin in ToolsAddin.dll (next to this program) and connects it.</summary>
        public void Connect(bool loadAddIn)
        {
            string dir = Path.GetDirectoryName(typeof(HostSession).Assembly.Location);
            string dll = Path.Combine(dir, "ToolsAddin.dll");
            Type t = null;
            if (!loadAddIn) Out("Starting without add-in (--no-addin).");
            else if (!File.Exists(dll)) Out("Starting without add-in: " + dll + " does not exist yet (the add-in, ToolsAddin, is not built).");
            else
            {
                try
                {
                    // Solid Edge creates add-ins through their COM registration. This stub finds
                    // the class by reflection on its ProgIdAttribute instead, so no registration
                    // is needed. A DLL whose types partly fail to load still yields the types that
                    // did load.
                    var asm = Assembly.LoadFrom(dll);
                    Type[] types;
                    try { types = asm.GetTypes(); } catch (ReflectionTypeLoadException ex) { types = ex.Types.Where(x => x != null).ToArray(); }
                    t = types.FirstOrDefault(x => x.GetCustomAttributes(typeof(ProgIdAttribute), false).Cast<ProgIdAttribute>().Any(p => p.Value == AddInProgId));
                    if (t == null) Out("Starting without add-in: no class with ProgId " + AddInProgId + " in " + dll + ".");
                }
                catch (Exception ex) { Out("Starting without add-in: " + dll + " does not load: " + ex.Message); }
            }

            // Solid Edge starts in the Application environment.
            App.Events.RaiseAfterEnvironmentActivate(App.ActiveEnv);
            if (t == null) return;

            var guid = t.GetCustomAttributes(typeof(GuidAttribute), false).Cast<GuidAttribute>().Select(g => "{" + g.Value.ToUpperInvariant() + "}").FirstOrDefault() ?? "{" + t.GUID.ToString().ToUpperInvariant() + "}";
            AddInObject = new AddIn(App, AddInProgId, guid);
            Out("Creating add-in " + AddInProgId + " (" + t.FullName + ", " + guid + ")");
            AddIn = (FW.ISolidEdgeAddIn)Activator.CreateInstance(t);
            AddInObject.Object = AddIn;
            Out("OnConnection");
            // The connect mode is always seConnectAtStartup in this stub. Solid Edge also connects
            // an add-in later with seConnectByUser, when a user turns it on.
            AddIn.OnConnection(App, FW.SeConnectMode.seConnectAtStartup, AddInObject);
            foreach (Environment env in App.EnvironmentsList.All)
            {
                AddIn.OnConnectToEnvironment(env.CATID, env, true);
            }
            Connected = true;
            Out("Add-in connected: '" + (AddInObject.Description ?? "").Trim() + "', GuiVersion " + AddInObject.GuiVersion + ", " + App.EnvironmentsList.All.Sum(e => e.Buttons.Count) + " buttons");
            App.Events.RaiseAfterEnvironmentActivate(App.ActiveEnv);
        }

        public void Disconnect()
        {
            var running = App.RunningCommand;
            if (running != null && !running.Finished) { Out("Ending the running command"); running.Done = true; }
            if (AddIn != null && Connected)
            {
                Out("OnDisconnection");
                // Likewise, only seDisconnectAtShutdown is ever passed here, never the mode for a
                // user turning the add-in off while the host keeps running.
                AddIn.OnDisconnection(FW.SeDisconnectMode.seDisconnectAtShutdown);
                Connected = false;
            }
        }

        /// <summary>The buttons of the active environment.</summary>
        public List<CommandBarButton> Buttons { get { return App.ActiveEnv.Buttons.ToList(); } }

        public CommandBarButton FindButton(string spec)
        {
            int id;
            var all = App.EnvironmentsList.All.SelectMany(e => e.Buttons).ToList();
            var active = Buttons;
            if (int.TryParse(spec, out id))
                return active.FirstOrDefault(b => b.Id == id) ?? all.FirstOrDefault(b => b.Id == id);
            Func<CommandBarButton, bool> m = b => (b.Caption ?? "").IndexOf(spec, StringComparison.OrdinalIgnoreCase) >= 0 || (b.CommandText ?? "").IndexOf(spec, StringComparison.OrdinalIgnoreCase) >= 0;
            return active.FirstOrDefault(m) ?? all.FirstOrDefault(m);
        }

        /// <summary>OnCommandUpdateUI: flags bit 1 = enabled, 2 = checked; text replaces the caption when given.</summary>
        public int UpdateUI(CommandBarButton b, out string text)
        {
            text = "";
            if (AddInObject == null) return 0;
            return AddInObject.RaiseOnCommandUpdateUI(b.Id, out text);
        }

        public void RunCommand(CommandBarButton b)
        {
            string text;
            int flags = UpdateUI(b, out text);
            Out("Button " + b.Id + " '" + b.Caption + "': OnCommandUpdateUI flags " + flags + (string.IsNullOrEmpty(text) ? "" : " text '" + text + "'"));
            if ((flags & 1) == 0) { Out("  The add-in reports the button disabled: not run (as Solid Edge would not)."); return; }
            App.Events.RaiseBeforeCommandRun(b.Id);
            Out("OnCommand " + b.Id);
            AddInObject.RaiseOnCommand(b.Id);
            App.Events.RaiseAfterCommandRun(b.Id);
        }

        public List<XmlObject> Elements()
        {
            return App.ActiveDoc == null ? new List<XmlObject>() : App.ActiveDoc.Elements().ToList();
        }

        /// <summary>Element by 1-based number of the list, by name (Name / UserDefinedName) or by its description.</summary>
        public XmlObject FindElement(string spec)
        {
            var list = Elements();
            int n;
            if (int.TryParse(spec, out n) && n >= 1 && n <= list.Count) return list[n - 1];
            return list.FirstOrDefault(e => e.Get("Name") == spec || e.Get("UserDefinedName") == spec)
                ?? list.FirstOrDefault(e => string.Equals(e.Get("Name"), spec, StringComparison.OrdinalIgnoreCase))
                ?? list.FirstOrDefault(e => e.Describe().IndexOf(spec, StringComparison.OrdinalIgnoreCase) >= 0);
        }

        public void Pick(XmlObject e)
        {
            App.Pick(e, e.X, e.Y, e.Z);
        }

        public void PrintDocument()
        {
            var d = App.ActiveDoc;
            if (d == null) { Out("No active document."); return; }
            Out("Document " + d.FullName + " (" + d.Type + ", environment " + App.ActiveEnvironment + ")");
            var dft = d as DraftDocument;
            if (dft != null)
            {
                foreach (var s in dft.AllSheets) Out("  Sheet " + s.Name + " [" + s.SectionType + "] " + s.SheetSizeOption + (s.Get("Background", null) != null ? " background " + s.Get("Background") : ""));
                var active = dft.ActiveSheet;
                Out("  Elements of the active sheet " + (active == null ? "-" : active.Name) + ":");
            }
            else Out("  Elements:");
            int i = 1;
            foreach (var e in Elements())
            {
                Out("   " + i++ + ". " + e.Describe());
                var occ = e as Occurrence;
                if (occ != null && occ.Subassembly) PrintSubs(occ.SubOccurrences, "        ");
            }
        }

        void PrintSubs(FW_A.SubOccurrences subs, string indent)
        {
            foreach (SubOccurrence s in subs)
            {
                Out(indent + s.ToString() + " (" + Path.GetFileName(s.SubOccurrenceFileName) + ")");
                if (s.Subassembly) PrintSubs(s.SubOccurrences, indent + "   ");
            }
        }

        public void PrintButtons()
        {
            var buttons = Buttons;
            Out("Buttons of environment " + App.ActiveEnvironment + ": " + buttons.Count);
            foreach (var b in buttons)
            {
                string text;
                int flags = UpdateUI(b, out text);
                Out("   " + b.Id + " [" + b.Group + "] " + b.Caption + ((flags & 1) != 0 ? "" : " (disabled)") + (string.IsNullOrEmpty(text) ? "" : " '" + text + "'"));
            }
        }
    }
}

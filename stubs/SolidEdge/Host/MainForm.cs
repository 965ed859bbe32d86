// Stand-in for Solid Edge (not rebuilt): the host window (buttons of the add-in, elements of the active
// document, status bar, log) and the command-line switches (Program.Main).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace SEStandIn.Host
{
    public class MainForm : Form
    {
        readonly HostSession _s;
        readonly bool _loadAddIn;
        readonly List<string[]> _steps;
        readonly FlowLayoutPanel _ribbon = new FlowLayoutPanel { Dock = DockStyle.Top, Height = 64, AutoScroll = true, BackColor = Color.Gainsboro };
        readonly ListView _elements = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, HideSelection = false, MultiSelect = false };
        readonly System.Windows.Forms.TextBox _log = new System.Windows.Forms.TextBox { Dock = DockStyle.Bottom, Height = 150, Multiline = true, ScrollBars = ScrollBars.Vertical, ReadOnly = true, Font = new Font(FontFamily.GenericMonospace, 8) };
        readonly ToolStripStatusLabel _status = new ToolStripStatusLabel("") { Spring = true, TextAlign = ContentAlignment.MiddleLeft };
        readonly ToolStripComboBox _docs = new ToolStripComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 160 };
        readonly ToolStripComboBox _sheets = new ToolStripComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 110 };
        readonly ToolStripLabel _env = new ToolStripLabel("");
        readonly System.Windows.Forms.Timer _idle = new System.Windows.Forms.Timer { Interval = 300 };
        public int ExitCode { get; set; }

        public MainForm(HostSession s, bool loadAddIn, List<string[]> steps)
        {
            _s = s; _loadAddIn = loadAddIn; _steps = steps;
            Text = "Solid Edge stand-in host";
            Size = new Size(1000, 700);

            var tools = new ToolStrip();
            tools.Items.Add(new ToolStripButton("Open...", null, (o, e) => OpenDialog()));
            tools.Items.Add(new ToolStripButton("Save", null, (o, e) => Try(() => { if (_s.App.ActiveDoc != null) _s.App.ActiveDoc.Save(); })));
            tools.Items.Add(new ToolStripButton("Save as...", null, (o, e) => SaveAsDialog()));
            tools.Items.Add(new ToolStripButton("Close", null, (o, e) => Try(() => { if (_s.App.ActiveDoc != null) _s.App.ActiveDoc.Close(false); })));
            tools.Items.Add(new ToolStripSeparator());
            tools.Items.Add(_docs);
            tools.Items.Add(new ToolStripLabel("Sheet:"));
            tools.Items.Add(_sheets);
            tools.Items.Add(new ToolStripSeparator());
            tools.Items.Add(new ToolStripButton("Pick", null, (o, e) => PickSelected()));
            tools.Items.Add(new ToolStripButton("End command", null, (o, e) => Try(() => { if (_s.App.RunningCommand != null) _s.App.RunningCommand.Done = true; })));
            _sheets.SelectedIndexChanged += (o, e) =>
            {
                var sh = _sheets.SelectedItem as Sheet; var d = _s.App.ActiveDoc as DraftDocument;
                if (sh != null && d != null && d.ActiveSheet != sh) { sh.Activate(); RefreshAll(); }
            };
            _docs.SelectedIndexChanged += (o, e) => { var d = _docs.SelectedItem as DocItem; if (d != null && d.Doc != _s.App.ActiveDoc) Try(() => d.Doc.Activate()); };

            _elements.Columns.Add("#", 40);
            _elements.Columns.Add("Element", 330);
            _elements.Columns.Add("Attributes", 480);
            _elements.DoubleClick += (o, e) => PickSelected();

            var status = new StatusStrip();
            status.Items.Add(new ToolStripStatusLabel("Status bar:"));
            status.Items.Add(_status);
            status.Items.Add(_env);

            Controls.Add(_elements);
            Controls.Add(_log);
            Controls.Add(_ribbon);
            Controls.Add(tools);
            Controls.Add(status);

            _s.Out = Print;
            _s.App.StatusBarChanged += t => _status.Text = t;
            _s.App.Events.AfterActiveDocumentChange += d => RefreshAll();
            _s.App.Events.AfterDocumentSave += d => RefreshAll();
            int ticks = 0;
            _idle.Tick += (o, e) =>
            {
                // In this stub a fixed 300 ms timer drives both events. A running command gets
                // Idle on every tick, and OnCommandUpdateUI runs on every fourth tick, about every
                // 1.2 s. Solid Edge raises them from its own idle processing instead.
                if (++ticks % 4 == 0) UpdateButtons();
                var c = _s.App.RunningCommand;
                if (c != null && !c.Finished) Try(() => c.RaiseIdle());
                _env.Text = "Environment: " + _s.App.ActiveEnvironment + (c != null && !c.Finished ? "  (command running)" : "");
            };
            Shown += (o, e) => Start();
            FormClosing += (o, e) => { _idle.Stop(); Try(() => _s.Disconnect()); };
        }

        void Print(string text)
        {
            Console.WriteLine(text);
            if (IsDisposed) return;
            _log.AppendText(text + System.Environment.NewLine);
        }

        void Try(Action a)
        {
            try { a(); }
            catch (Exception ex)
            {
                var inner = ex is System.Reflection.TargetInvocationException && ex.InnerException != null ? ex.InnerException : ex;
                Print("Error: " + inner.GetType().Name + ": " + inner.Message);
                ExitCode = 1;
            }
        }

        void Start()
        {
            _s.App.MainWindowHandle = Handle.ToInt32();
            Try(() => _s.Connect(_loadAddIn));
            RefreshAll();
            _idle.Start();
            if (_steps.Count > 0) BeginInvoke(new Action(RunSteps));
        }

        // ------------------------------------------------------------------ switches
        void RunSteps()
        {
            foreach (var step in _steps)
            {
                string sw = step[0], arg = step.Length > 1 ? step[1] : null;
                Print("> " + sw + (arg == null ? "" : " " + arg));
                switch (sw)
                {
                    case "--open": Try(() => _s.App.DocumentsList.OpenDocument(arg)); Try(() => _s.PrintDocument()); break;
                    case "--list": Try(() => _s.PrintDocument()); break;
                    case "--buttons": Try(() => _s.PrintButtons()); break;
                    case "--command": Try(() => _s.RunCommand(Button(arg))); break;
                    case "--help-url": Try(() => { var b = Button(arg); Print("Online help of button " + b.Id + ": '" + _s.AddInObject.RaiseOnCommandOnLineHelp(b.Id, "") + "'"); }); break;
                    case "--pick":
                        Try(() =>
                        {
                            var e = _s.FindElement(arg);
                            if (e == null) throw new ArgumentException("No element " + arg + " in the active document (see --list)");
                            _s.Pick(e);
                        });
                        break;
                    case "--key": Try(() => { if (_s.App.RunningCommand != null) _s.App.RunningCommand.RaiseKeyPress((short)(arg.Length == 1 ? arg[0] : int.Parse(arg))); }); break;
                    case "--done": Try(() => { if (_s.App.RunningCommand != null) _s.App.RunningCommand.Done = true; }); break;
                    case "--sheet": Try(() => { ((DraftDocument)_s.App.ActiveDoc).AllSheets.First(x => x.Name == arg).Activate(); _s.PrintDocument(); }); break;
                    case "--activate": Try(() => ((Document)_s.App.DocumentsList.Item(arg)).Activate()); break;
                    case "--save": Try(() => _s.App.ActiveDoc.Save()); break;
                    case "--save-as": Try(() => _s.App.ActiveDoc.SaveAs(arg)); break;
                    case "--close": Try(() => _s.App.ActiveDoc.Close(false)); break;
                    case "--status": Print("Status bar: " + _s.App.StatusBar); break;
                    case "--wait": Wait(int.Parse(arg)); break;
                    case "--quit": Print("Closing: OnDisconnection"); Close(); return;
                }
                Wait(100);
                RefreshAll();
            }
        }

        CommandBarButton Button(string spec)
        {
            var b = _s.FindButton(spec);
            if (b == null) throw new ArgumentException("No button " + spec + " (see --buttons)");
            return b;
        }

        /// <summary>Lets the window (and modeless dialogs of a command) run for ms milliseconds.</summary>
        void Wait(int ms)
        {
            var end = DateTime.Now.AddMilliseconds(ms);
            while (DateTime.Now < end) { System.Windows.Forms.Application.DoEvents(); System.Threading.Thread.Sleep(20); }
        }

        // ------------------------------------------------------------------ window
        class DocItem
        {
            public Document Doc;
            public override string ToString() { return Doc.Name; }
        }

        void RefreshAll()
        {
            if (IsDisposed) return;
            _docs.Items.Clear();
            foreach (var d in _s.App.DocumentsList.OpenDocs) { var it = new DocItem { Doc = d }; _docs.Items.Add(it); if (d == _s.App.ActiveDoc) _docs.SelectedItem = it; }
            _sheets.Items.Clear();
            var dft = _s.App.ActiveDoc as DraftDocument;
            if (dft != null) foreach (var sh in dft.AllSheets) { _sheets.Items.Add(sh); if (sh == dft.ActiveSheet) _sheets.SelectedItem = sh; }
            Text = "Solid Edge stand-in host" + (_s.App.ActiveDoc == null ? "" : " - " + _s.App.ActiveDoc.FullName);
            _env.Text = "Environment: " + _s.App.ActiveEnvironment;

            _ribbon.Controls.Clear();
            if (_s.AddInObject == null) _ribbon.Controls.Add(new Label { AutoSize = true, Text = "No add-in loaded (ToolsAddin.dll with ProgId " + HostSession.AddInProgId + " not found in the program's folder)." });
            foreach (var b in _s.Buttons)
            {
                var btn = b;
                var c = new Button { AutoSize = true, Tag = btn };
                new ToolTip().SetToolTip(c, btn.Id + " [" + btn.Group + "] " + btn.TooltipText);
                c.Click += (o, e) => Try(() => { _s.RunCommand(btn); RefreshAll(); });
                _ribbon.Controls.Add(c);
            }
            UpdateButtons();

            _elements.Items.Clear();
            int i = 1;
            foreach (var e in _s.Elements())
            {
                var attrs = string.Join(" ", e.Xml.Attributes().Select(a => a.Name.LocalName + "=" + a.Value));
                _elements.Items.Add(new ListViewItem(new[] { (i++).ToString(), e.Describe(), attrs }) { Tag = e });
            }
            _status.Text = _s.App.StatusBar;
        }

        /// <summary>OnCommandUpdateUI for every shown button, as Solid Edge asks it while idle.</summary>
        void UpdateButtons()
        {
            foreach (Control c in _ribbon.Controls)
            {
                var b = c.Tag as CommandBarButton;
                if (b == null) continue;
                string text = ""; int flags = 0;
                try { flags = _s.UpdateUI(b, out text); } catch (Exception) { }
                c.Enabled = (flags & 1) != 0;
                c.Text = string.IsNullOrEmpty(text) ? b.Caption : text;
            }
        }

        void PickSelected()
        {
            if (_elements.SelectedItems.Count == 0) { Print("Select an element first."); return; }
            var e = (XmlObject)_elements.SelectedItems[0].Tag;
            Try(() => _s.Pick(e));
            RefreshAll();
        }

        void OpenDialog()
        {
            using (var dlg = new OpenFileDialog { Filter = "Solid Edge documents (*.dft;*.asm;*.par;*.psm)|*.dft;*.asm;*.par;*.psm|All files|*.*" })
                if (dlg.ShowDialog(this) == DialogResult.OK) Try(() => _s.App.DocumentsList.OpenDocument(dlg.FileName));
            RefreshAll();
        }

        void SaveAsDialog()
        {
            if (_s.App.ActiveDoc == null) return;
            using (var dlg = new SaveFileDialog { FileName = _s.App.ActiveDoc.Name })
                if (dlg.ShowDialog(this) == DialogResult.OK) Try(() => _s.App.ActiveDoc.SaveAs(dlg.FileName));
            RefreshAll();
        }
    }

    public static class Program
    {
        public const string Usage =
@"SEHost.exe - Solid Edge stand-in host (loads the add-in VALRETIATools.Addin from ToolsAddin.dll next to it)
  --open FILE        open a .dft .asm .par .psm (XML) file and print its elements
  --list             print the elements of the active document (numbered)
  --buttons          print the buttons the add-in registered for the active environment (with OnCommandUpdateUI)
  --command ID|TEXT  run a button (OnCommandUpdateUI, then OnCommand) by command id or caption text
  --help-url ID|TEXT Shift+F1 over a button: OnCommandOnLineHelp, print the help URL the add-in gives ('' = none)
  --pick N|NAME      pick an element of the active document for the running command (Mouse events)
  --key K            KeyPress to the running command      --done   end the running command (Terminate)
  --activate NAME    make an open document the active one  --sheet NAME  make a draft sheet the active one
  --save | --save-as FILE | --close     save / save as / close the active document
  --status           print the status bar                 --wait MS   let the window run MS milliseconds
  --no-addin         start without the add-in             --quit      close (OnDisconnection) and exit
  --invisible        Application.Visible = False (as when Solid Edge runs by automation: the add-in shows no start messages)
Switches run in the given order after the window has started. Without --quit the window stays open.";

        [STAThread]
        public static int Main(string[] args)
        {
            var steps = new List<string[]>();
            bool loadAddIn = true;
            var session = new HostSession();
            var withArg = new HashSet<string> { "--open", "--command", "--help-url", "--pick", "--key", "--activate", "--save-as", "--wait", "--sheet" };
            for (int i = 0; i < args.Length; i++)
            {
                string a = args[i];
                if (a == "--help" || a == "-?" || a == "/?") { Console.WriteLine(Usage); return 0; }
                if (a == "--no-addin") { loadAddIn = false; continue; }
                if (a == "--invisible") { session.App.Visible = false; continue; }
                if (withArg.Contains(a))
                {
                    if (i + 1 >= args.Length) { Console.WriteLine("Missing value after " + a + "\n" + Usage); return 2; }
                    steps.Add(new[] { a, args[++i] });
                }
                else if (a.StartsWith("--")) steps.Add(new[] { a });
                else steps.Add(new[] { "--open", a });
            }
            System.Windows.Forms.Application.EnableVisualStyles();
            // An exception a tool lets escape (e.g. in its form's Load) is printed, and the host runs on as Solid Edge does.
            System.Windows.Forms.Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException);
            MainForm form = null;
            System.Windows.Forms.Application.ThreadException += (o, e) =>
            {
                Console.WriteLine("Unhandled exception in the add-in or a tool: " + e.Exception);
                if (form != null) form.ExitCode = 1;
            };
            form = new MainForm(session, loadAddIn, steps);
            System.Windows.Forms.Application.Run(form);
            return form.ExitCode;
        }
    }
}

// Stand-in for Solid Edge (not rebuilt): the AddIn object the host hands to an add-in's OnConnection
// (Description, GuiVersion, GUID, SetAddInInfo, AddCommandBarButton) and its connection points, so the
// add-in can advise its ISEAddInEventsEx / ISEAddInEventsEx2 sink for OnCommand / OnCommandUpdateUI.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices.ComTypes;
using FW = SolidEdgeFramework_VALRETIA;

namespace SEStandIn
{
    public partial class AddIn : FW.ISEAddInEx2, FW.ISolidEdgeBarEx2, IConnectionPointContainer
    {
        readonly Application _app;
        readonly List<ConnectionPoint> _points = new List<ConnectionPoint>();

        public AddIn(Application app, string progId, string guid)
        {
            _app = app; ProgID = progId; GUID = guid; Description = ""; Connect = true; Visible = true;
            foreach (var t in new[] { typeof(FW.ISEAddInEventsEx2), typeof(FW.ISEAddInEventsEx) })
                _points.Add(new ConnectionPoint(this, t));
            CommandTexts = new Dictionary<int, string>();
        }

        public object Application { get { return _app; } }
        public string Description { get; set; }
        public int GuiVersion { get; set; }
        public string GUID { get; private set; }
        public string ProgID { get; private set; }
        public bool Connect { get; set; }
        public bool Visible { get; set; }
        public object Object { get; set; }

        /// <summary>Command id -> command text given to SetAddInInfo.</summary>
        public Dictionary<int, string> CommandTexts { get; private set; }

        /// <summary>
        /// The instance handle and the four bitmap ids are ignored here, so no command images are
        /// loaded, where Solid Edge uses them for the command images; only id-to-text pairs are
        /// kept, up to the smallest of nNumberOfCommands and the two array lengths.
        /// </summary>
        public void SetAddInInfo(int nInstanceHandle, string EnvCatID, string CategoryName, int nIDColorBitmapMedium, int nIDColorBitmapLarge, int nIDMonochromeBitmapMedium, int nIDMonochromeBitmapLarge, int nNumberOfCommands, object CommandNames, object CommandIDs)
        {
            var names = ((System.Collections.IEnumerable)CommandNames).Cast<object>().Select(o => Convert.ToString(o)).ToList();
            var ids = ((System.Collections.IEnumerable)CommandIDs).Cast<object>().Select(o => Convert.ToInt32(o)).ToList();
            for (int i = 0; i < nNumberOfCommands && i < names.Count && i < ids.Count; i++) CommandTexts[ids[i]] = names[i];
            _app.Say("SetAddInInfo " + EnvCatID + " tab '" + CategoryName.Trim() + "' " + nNumberOfCommands + " commands");
        }

        public FW.CommandBarButton AddCommandBarButton(string EnvCatID, string CommandBarName, int nCommandID)
        {
            var env = (Environment)_app.Environments.Item(EnvCatID);
            var b = new CommandBarButton(this, env.CATID, CommandBarName, nCommandID);
            string text;
            if (CommandTexts.TryGetValue(nCommandID, out text))
            {
                b.CommandText = text;
                var parts = text.Split('\n');
                b.Caption = parts.Length > 1 ? parts[1] : parts[0];
                b.TooltipText = parts.Length > 2 ? parts[2] : b.Caption;
            }
            env.Buttons.RemoveAll(x => x.Id == nCommandID && x.AddIn == this);
            env.Buttons.Add(b);
            return b;
        }

        /// <summary>Sinks advised on the connection points (the add-in itself).</summary>
        public IEnumerable<object> Sinks { get { return _points.SelectMany(p => p.Sinks.Values).Distinct(); } }

        /// <summary>OnCommand as the host calls it, through the richest events interface a sink implements.</summary>
        public void RaiseOnCommand(int id)
        {
            foreach (var s in Sinks)
            {
                var d = _app.ActiveDoc;
                if (s is FW.ISEAddInEventsEx2) ((FW.ISEAddInEventsEx2)s).OnCommand(id, FW.ShortCutMenuContextConstants.seShortCutForGraphicLocate, _app.ActiveDocumentType, d, d == null ? null : d.WindowObject, d == null ? null : d.WindowObject.SelectSet);
                else if (s is FW.ISEAddInEventsEx) ((FW.ISEAddInEventsEx)s).OnCommand(id);
            }
        }

        /// <summary>OnCommandUpdateUI: flags (1 = enabled, 2 = checked) and the text the add-in gives.</summary>
        public int RaiseOnCommandUpdateUI(int id, out string text)
        {
            int flags = 0; text = ""; int bmp = 0;
            foreach (var s in Sinks)
            {
                var d = _app.ActiveDoc;
                if (s is FW.ISEAddInEventsEx2) ((FW.ISEAddInEventsEx2)s).OnCommandUpdateUI(id, FW.ShortCutMenuContextConstants.seShortCutForGraphicLocate, _app.ActiveDocumentType, d, d == null ? null : d.WindowObject, d == null ? null : d.WindowObject.SelectSet, ref flags, ref text, ref bmp);
                else if (s is FW.ISEAddInEventsEx) ((FW.ISEAddInEventsEx)s).OnCommandUpdateUI(id, ref flags, ref text, ref bmp);
            }
            return flags;
        }

        /// <summary>OnCommandOnLineHelp (Shift+F1 over a button): the help URL the add-in gives back, else the one passed in.</summary>
        public string RaiseOnCommandOnLineHelp(int id, string url)
        {
            foreach (var s in Sinks)
                if (s is FW.ISEAddInEventsEx2) ((FW.ISEAddInEventsEx2)s).OnCommandOnLineHelp(id, id, ref url);
                else if (s is FW.ISEAddInEventsEx) ((FW.ISEAddInEventsEx)s).OnCommandOnLineHelp(id, id, ref url);
            return url;
        }

        public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum) { throw new NotImplementedException("EnumConnectionPoints (Solid Edge stand-in)"); }

        /// <summary>
        /// An interface id with no connection point leaves ppCP null here, where a COM container
        /// fails with CONNECT_E_NOCONNECTION, which .NET raises as a COMException.
        /// </summary>
        public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP)
        {
            var g = riid;
            ppCP = _points.FirstOrDefault(p => p.Interface.GUID == g);
        }
    }

    public partial class ConnectionPoint : IConnectionPoint
    {
        readonly AddIn _owner;
        int _next = 1;
        public ConnectionPoint(AddIn owner, Type iface) { _owner = owner; Interface = iface; Sinks = new Dictionary<int, object>(); }
        public Type Interface { get; private set; }
        public Dictionary<int, object> Sinks { get; private set; }
        public void GetConnectionInterface(out Guid pIID) { pIID = Interface.GUID; }
        public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC) { ppCPC = _owner; }
        /// <summary>
        /// Any object is accepted as a sink, and Unadvise ignores an unknown cookie, where COM
        /// connection points reject a sink that lacks the interface and report an unknown cookie as
        /// an error.
        /// </summary>
        public void Advise(object pUnkSink, out int pdwCookie) { pdwCookie = _next++; Sinks[pdwCookie] = pUnkSink; }
        public void Unadvise(int dwCookie) { Sinks.Remove(dwCookie); }
        public void EnumConnections(out IEnumConnections ppEnum) { throw new NotImplementedException("EnumConnections (Solid Edge stand-in)"); }
    }
}

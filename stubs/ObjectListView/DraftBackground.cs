// Stand-in for ObjectListView (BrightIdeasSoftware, not served; not rebuilt): the members
// DraftBackground's replace viewers call: the cell edit events (CellEditStarting may cancel the edit
// or put its own editor, e.g. a ComboBox, into e.Control; CellEditFinishing may cancel the write-back),
// cell tool tips (CellToolTipShowing, shown in a ToolTip while the mouse rests on a cell), and
// the settings UseCellFormatEvents, Sortable, CellEditUseWholeCell, AddDecoration (kept, not drawn).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace BrightIdeasSoftware
{
    public partial class ObjectListView
    {
        /// <summary>Raised before a cell editor is shown: Cancel stops the edit, Control replaces the editor.</summary>
        public event CellEditEventHandler CellEditStarting;
        /// <summary>Raised when an edit ends, before the value is written: Cancel keeps the model as it is.</summary>
        public event CellEditEventHandler CellEditFinishing;
        public event CellEditEventHandler CellEditValidating;
        public event EventHandler<ToolTipShowingEventArgs> CellToolTipShowing;
        /// <summary>Declared for the callers; a Details ListView header gives no mouse events here, so it is not raised.</summary>
        public event EventHandler<ToolTipShowingEventArgs> HeaderToolTipShowing;

        public bool UseCellFormatEvents { get; set; }

        private readonly List<object> decorations = new List<object>();
        public void AddDecoration(object decoration) { decorations.Add(decoration); }

        /// <summary>Raises CellEditStarting; true when the handler cancelled the edit.</summary>
        private bool OnCellEditStarting(CellEditEventArgs args)
        {
            if (CellEditStarting != null) CellEditStarting(this, args);
            return args.Cancel;
        }

        /// <summary>Raises CellEditValidating and CellEditFinishing; true when the value may be written.</summary>
        private bool OnCellEditFinishing(CellEditEventArgs args)
        {
            if (!args.Cancel && CellEditValidating != null) CellEditValidating(this, args);
            if (CellEditFinishing != null) CellEditFinishing(this, args);
            return !args.Cancel;
        }

        private ToolTip cellToolTip;
        private OLVListItem toolTipItem;
        private int toolTipColumn = -1;

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (CellToolTipShowing == null) return;
            OLVListItem item = GetItemAt(e.X, e.Y) as OLVListItem;
            int col = ColumnIndexAt(item, e.Location);
            if (item == toolTipItem && col == toolTipColumn) return;
            toolTipItem = item;
            toolTipColumn = col;
            if (cellToolTip == null) cellToolTip = new ToolTip();
            cellToolTip.Hide(this);
            if (item == null || col < 0) return;
            var args = new ToolTipShowingEventArgs { ListView = this, Item = item, Model = item.RowObject, Column = GetColumn(col), ColumnIndex = col, AutoPopDelay = 5000 };
            CellToolTipShowing(this, args);
            if (string.IsNullOrEmpty(args.Text)) return;
            cellToolTip.ToolTipTitle = args.Title ?? "";
            cellToolTip.IsBalloon = args.IsBalloon;
            cellToolTip.ToolTipIcon = args.StandardIcon == ToolTipControl.StandardIcons.Warning ? ToolTipIcon.Warning
                : args.StandardIcon == ToolTipControl.StandardIcons.Error ? ToolTipIcon.Error
                : args.StandardIcon == ToolTipControl.StandardIcons.Info ? ToolTipIcon.Info : ToolTipIcon.None;
            if (!args.BackColor.IsEmpty) cellToolTip.BackColor = args.BackColor;
            cellToolTip.Show(args.Text, this, e.X + 12, e.Y + 16, args.AutoPopDelay);
        }
    }

    public partial class OLVColumn
    {
        public bool Sortable { get; set; }
        public bool CellEditUseWholeCell { get; set; }
    }

    public partial class CellEditEventArgs
    {
        /// <summary>The model of the row (same as RowObject).</summary>
        public object Model { get { return RowObject; } }
    }

    public static partial class ToolTipControl
    {
        public enum StandardIcons { None = 0, Info = 1, Warning = 2, Error = 3 }
    }

    public partial class ToolTipShowingEventArgs : CellEventArgs
    {
        public string Title { get; set; }
        public string Text { get; set; }
        public Color BackColor { get; set; }
        public bool IsBalloon { get; set; }
        public ToolTipControl.StandardIcons StandardIcon { get; set; }
        public int AutoPopDelay { get; set; }
    }

    /// <summary>Border around the cell being edited (kept; the stand-in draws no decorations).</summary>
    public partial class EditingCellBorderDecoration
    {
        public EditingCellBorderDecoration() { }
        public EditingCellBorderDecoration(bool useLightBrush) { UseLightBrush = useLightBrush; }
        public bool UseLightBrush { get; set; }
    }
}

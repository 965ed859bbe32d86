// Replacement for Guifreaks Navisuite's NaviGroup (third-party control, not served; not the original code):
// a small collapsible group with a titled header that holds child controls (DimEdit puts a panel of
// buttons in it). Only the members FrmMainGroups calls: New(IContainer), ISupportInitialize, Caption,
// Expanded, ExpandedHeight, HeaderHeight, HeaderContextMenuStrip, Expand(), Collapse(). A left click on
// the header toggles the group; a right click shows HeaderContextMenuStrip.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Guifreaks.Navisuite
{
    public class NaviGroup : Panel, ISupportInitialize
    {
        private const int HEADER_HEIGHT = 20;
        private string _caption;
        private bool _expanded = true;
        private int _expandedHeight = 100;
        private bool _initializing;
        private bool _settingHeight;

        public NaviGroup()
        {
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer, true);
            Padding = new Padding(1, HEADER_HEIGHT + 2, 1, 1);
        }

        public NaviGroup(IContainer container) : this()
        {
            if (container != null) container.Add(this);
        }

        /// <summary>Title shown in the header.</summary>
        public string Caption
        {
            get { return _caption; }
            set { _caption = value; Invalidate(new Rectangle(0, 0, Width, HEADER_HEIGHT)); }
        }

        /// <summary>Height of the header strip (the group's height when collapsed).</summary>
        [Browsable(false)]
        public int HeaderHeight { get { return HEADER_HEIGHT; } }

        /// <summary>Height the group takes when expanded.</summary>
        public int ExpandedHeight
        {
            get { return _expandedHeight; }
            set { _expandedHeight = value; }
        }

        public bool Expanded
        {
            get { return _expanded; }
            set { if (value) Expand(); else Collapse(); }
        }

        /// <summary>Context menu of the header (right click).</summary>
        public ContextMenuStrip HeaderContextMenuStrip { get; set; }

        public void Expand()
        {
            _expanded = true;
            ApplyHeight(_expandedHeight);
            Invalidate();
        }

        public void Collapse()
        {
            _expanded = false;
            ApplyHeight(HEADER_HEIGHT);
            Invalidate();
        }

        private void ApplyHeight(int h)
        {
            _settingHeight = true;
            try { Height = h; }
            finally { _settingHeight = false; }
        }

        // A height set from outside becomes the expanded height; a collapsed group keeps its header height.
        protected override void SetBoundsCore(int x, int y, int width, int height, BoundsSpecified specified)
        {
            if (!_settingHeight && (specified & BoundsSpecified.Height) != 0 && !_initializing)
            {
                if (height > HEADER_HEIGHT || _expanded) _expandedHeight = Math.Max(height, HEADER_HEIGHT);
                if (!_expanded) height = HEADER_HEIGHT;
            }
            base.SetBoundsCore(x, y, width, height, specified);
        }

        public void BeginInit() { _initializing = true; }

        public void EndInit()
        {
            _initializing = false;
            if (!_expanded) ApplyHeight(HEADER_HEIGHT);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (e.Y > HEADER_HEIGHT) return;
            if (e.Button == MouseButtons.Left)
            {
                if (_expanded) Collapse(); else Expand();
            }
            else if (e.Button == MouseButtons.Right && HeaderContextMenuStrip != null)
            {
                HeaderContextMenuStrip.Show(this, e.Location);
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var header = new Rectangle(0, 0, Width - 1, HEADER_HEIGHT - 1);
            using (var back = new SolidBrush(SystemColors.ControlDark))
                e.Graphics.FillRectangle(back, header);
            e.Graphics.DrawRectangle(SystemPens.ControlDarkDark, header);
            TextRenderer.DrawText(e.Graphics, (_expanded ? "\u25BC " : "\u25BA ") + (_caption ?? ""), Font,
                new Rectangle(4, 0, Width - 8, HEADER_HEIGHT), SystemColors.ControlLightLight,
                TextFormatFlags.VerticalCenter | TextFormatFlags.Left | TextFormatFlags.EndEllipsis);
        }
    }
}

// Stand-in for ObjectListView (BrightIdeasSoftware, not served; not rebuilt): a small working
// replacement written from its callers. It lists model objects in a Details ListView (one column per
// OLVColumn, text from the AspectName property), edits a cell in place with a TextBox and raises
// CellEditFinished, raises CellRightClick with the model under the mouse, and DataListView binds a
// DataSource. Every class is partial: other parts add the members they call in their own files.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace BrightIdeasSoftware
{
    public delegate void CellEditEventHandler(object sender, CellEditEventArgs e);

    /// <summary>A ListView that shows model objects through OLVColumns.</summary>
    public partial class ObjectListView : ListView, ISupportInitialize
    {
        public enum CellEditActivateMode { None = 0, SingleClick = 1, DoubleClick = 2, F2Only = 3, SingleClickAlways = 4 }

        private readonly List<OLVColumn> allColumns = new List<OLVColumn>();
        private ArrayList objects = new ArrayList();
        private Control cellEditor;
        private CellEditEventArgs cellEditArgs;

        public ObjectListView()
        {
            View = View.Details;
            FullRowSelect = true;
            HideSelection = false;
        }

        /// <summary>Every column, shown or not; RebuildColumns shows them.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public List<OLVColumn> AllColumns { get { return allColumns; } }

        public CellEditActivateMode CellEditActivation { get; set; }
        public bool CellEditUseWholeCell { get; set; }
        public bool UseTranslucentSelection { get; set; }
        public bool UseExplorerTheme { get; set; }
        public bool HasCollapsibleGroups { get; set; }
        public Color AlternateRowBackColor { get; set; }
        public Color HighlightBackgroundColor { get; set; }
        public Color HighlightForegroundColor { get; set; }

        public event CellEditEventHandler CellEditFinished;
        public event EventHandler<CellRightClickEventArgs> CellRightClick;

        public void BeginInit() { }
        public void EndInit() { }

        /// <summary>The model objects shown, in order.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual IEnumerable Objects
        {
            get { return objects; }
            set { SetObjects(value); }
        }

        public virtual void SetObjects(IEnumerable collection)
        {
            FinishCellEdit(false);
            objects = new ArrayList();
            if (collection != null)
                foreach (object o in collection) objects.Add(o);
            BuildList();
        }

        /// <summary>The first selected row, or null.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public OLVListItem SelectedItem
        {
            get { return SelectedIndices.Count > 0 ? (OLVListItem)Items[SelectedIndices[0]] : null; }
        }

        /// <summary>Shows AllColumns (those with IsVisible) as the columns of the list.</summary>
        public virtual void RebuildColumns()
        {
            FinishCellEdit(false);
            BeginUpdate();
            try
            {
                Columns.Clear();
                foreach (OLVColumn col in allColumns)
                    if (col.IsVisible) Columns.Add(col);
                BuildList();
            }
            finally { EndUpdate(); }
        }

        /// <summary>Creates one row per model object.</summary>
        public virtual void BuildList()
        {
            BeginUpdate();
            try
            {
                Items.Clear();
                for (int i = 0; i < objects.Count; i++)
                {
                    OLVListItem item = new OLVListItem(objects[i]);
                    FillItem(item);
                    Items.Add(item);
                }
            }
            finally { EndUpdate(); }
        }

        /// <summary>Writes the texts of the model's cells into the row again.</summary>
        public virtual void RefreshItem(OLVListItem item)
        {
            if (item != null) FillItem(item);
        }

        private void FillItem(OLVListItem item)
        {
            item.SubItems.Clear();
            if (Columns.Count == 0) { item.Text = Convert.ToString(item.RowObject); return; }
            for (int c = 0; c < Columns.Count; c++)
            {
                OLVColumn col = Columns[c] as OLVColumn;
                string text = col == null ? "" : col.GetStringValue(item.RowObject);
                if (c == 0) item.Text = text; else item.SubItems.Add(text);
            }
            FormatItem(item); // images and FormatRow/FormatCell (DrawingFinder.cs)
        }

        /// <summary>The visible column at display position index, or null.</summary>
        public OLVColumn GetColumn(int index)
        {
            return index >= 0 && index < Columns.Count ? Columns[index] as OLVColumn : null;
        }

        private int ColumnIndexAt(OLVListItem item, Point p)
        {
            if (item == null) return -1;
            int x = item.Bounds.Left;
            for (int c = 0; c < Columns.Count; c++)
            {
                int w = Columns[c].Width;
                if (p.X >= x && p.X < x + w) return c;
                x += w;
            }
            return -1;
        }

        private Rectangle CellBounds(OLVListItem item, int column)
        {
            Rectangle r = item.Bounds;
            int x = r.Left;
            for (int c = 0; c < column; c++) x += Columns[c].Width;
            return new Rectangle(x, r.Top, Columns[column].Width, r.Height);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (e.Button != MouseButtons.Left || CellEditActivation == CellEditActivateMode.None) return;
            // SingleClick and SingleClickAlways behave alike in this stub: a left click on any
            // editable cell, the first column included, starts an edit. In ObjectListView,
            // SingleClick leaves a click on the primary column to plain row selection.
            if (CellEditActivation == CellEditActivateMode.DoubleClick || CellEditActivation == CellEditActivateMode.F2Only) return;
            OLVListItem item = GetItemAt(e.X, e.Y) as OLVListItem;
            StartCellEdit(item, ColumnIndexAt(item, e.Location));
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            if (CellEditActivation != CellEditActivateMode.DoubleClick) return;
            OLVListItem item = GetItemAt(e.X, e.Y) as OLVListItem;
            StartCellEdit(item, ColumnIndexAt(item, e.Location));
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.KeyCode == Keys.F2 && CellEditActivation != CellEditActivateMode.None && SelectedItem != null)
            {
                for (int c = 0; c < Columns.Count; c++)
                    if (GetColumn(c) != null && GetColumn(c).IsEditable) { StartCellEdit(SelectedItem, c); break; }
            }
        }

        /// <summary>Puts a TextBox over the cell when its column is editable.</summary>
        public virtual void StartCellEdit(OLVListItem item, int subItemIndex)
        {
            FinishCellEdit(true);
            OLVColumn col = GetColumn(subItemIndex);
            if (item == null || col == null || !col.IsEditable) return;
            object value = col.GetValue(item.RowObject);
            cellEditArgs = new CellEditEventArgs(col, null, CellBounds(item, subItemIndex), item, subItemIndex);
            cellEditArgs.Value = value;
            if (OnCellEditStarting(cellEditArgs)) { cellEditArgs = null; return; } // (DraftBackground.cs)
            cellEditor = cellEditArgs.Control ?? new TextBox();
            if (cellEditArgs.Control == null) cellEditor.Text = Convert.ToString(value);
            cellEditor.Bounds = cellEditArgs.CellBounds;
            cellEditor.Font = Font;
            cellEditArgs.Control = cellEditor;
            cellEditor.KeyDown += (s, e) =>
            {
                if (e.KeyCode == Keys.Enter) { e.Handled = true; e.SuppressKeyPress = true; FinishCellEdit(true); }
                else if (e.KeyCode == Keys.Escape) { e.Handled = true; e.SuppressKeyPress = true; FinishCellEdit(false); }
            };
            cellEditor.LostFocus += (s, e) => FinishCellEdit(true);
            Controls.Add(cellEditor);
            cellEditor.Focus();
            if (cellEditor is TextBox) ((TextBox)cellEditor).SelectAll();
        }

        /// <summary>Ends a running cell edit: with commit the value goes into the model and CellEditFinished is raised.</summary>
        public virtual void FinishCellEdit(bool commit)
        {
            Control editor = cellEditor;
            CellEditEventArgs args = cellEditArgs;
            if (editor == null) return;
            cellEditor = null;
            cellEditArgs = null;
            args.NewValue = editor.Text;
            args.Cancel = !commit;
            if (commit && OnCellEditFinishing(args))
            {
                args.Column.PutValue(args.RowObject, args.NewValue);
                args.ListViewItem.SubItems[args.SubItemIndex].Text = Convert.ToString(args.NewValue);
            }
            Controls.Remove(editor);
            editor.Dispose();
            if (CellEditFinished != null) CellEditFinished(this, args);
            Focus();
        }

        protected override void WndProc(ref Message m)
        {
            const int WM_CONTEXTMENU = 0x007B;
            if (m.Msg == WM_CONTEXTMENU && HandleContextMenu(PointToClient(Cursor.Position))) return;
            base.WndProc(ref m);
        }

        /// <summary>Raises CellRightClick; shows the menu strip the handler chose. True when a menu was shown.</summary>
        protected virtual bool HandleContextMenu(Point p)
        {
            FinishCellEdit(true);
            OLVListItem item = GetItemAt(p.X, p.Y) as OLVListItem;
            int col = ColumnIndexAt(item, p);
            if (item != null && !item.Selected) { SelectedItems.Clear(); item.Selected = true; }
            CellRightClickEventArgs args = new CellRightClickEventArgs();
            args.Item = item;
            args.Model = item == null ? null : item.RowObject;
            args.ColumnIndex = col;
            args.Column = GetColumn(col);
            args.Location = p;
            args.RowIndex = item == null ? -1 : item.Index;
            args.MenuStrip = ContextMenuStrip;
            if (CellRightClick != null) CellRightClick(this, args);
            if (args.Handled) return true;
            if (args.MenuStrip == null) return CellRightClick != null;
            args.MenuStrip.Show(this, p);
            return true;
        }
    }

    /// <summary>An ObjectListView fed from a DataSource (a list, a DataTable, a DataView or a DataSet).</summary>
    public partial class DataListView : ObjectListView
    {
        private object dataSource;

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public object DataSource
        {
            get { return dataSource; }
            set
            {
                dataSource = value;
                IEnumerable rows = Rows(value);
                if (GenerateColumns(value, rows)) RebuildColumns();
                SetObjects(rows);
            }
        }

        private IEnumerable Rows(object source)
        {
            if (source == null) return null;
            if (source is System.Data.DataSet)
            {
                System.Data.DataSet ds = (System.Data.DataSet)source;
                if (ds.Tables.Count == 0) return null;
                source = ds.Tables[0];
            }
            if (source is System.Data.DataTable) return ((System.Data.DataTable)source).DefaultView;
            if (source is IListSource) return ((IListSource)source).GetList();
            return source as IEnumerable;
        }

        private bool GenerateColumns(object source, IEnumerable rows)
        {
            if (rows == null) return false;
            PropertyDescriptorCollection props = null;
            if (rows is ITypedList) props = ((ITypedList)rows).GetItemProperties(null);
            else
            {
                foreach (object o in rows) { props = TypeDescriptor.GetProperties(o); break; }
                if (props == null)
                {
                    Type t = ListItemType(rows);
                    if (t != null) props = TypeDescriptor.GetProperties(t);
                }
            }
            if (props == null) return false;
            bool added = false;
            foreach (PropertyDescriptor pd in props)
            {
                if (!pd.IsBrowsable || AllColumns.Exists(c => string.Equals(c.AspectName, pd.Name, StringComparison.OrdinalIgnoreCase))) continue;
                OLVColumn col = new OLVColumn(pd.DisplayName, pd.Name);
                col.IsEditable = !pd.IsReadOnly;
                AllColumns.Add(col);
                added = true;
            }
            return added;
        }

        private static Type ListItemType(IEnumerable rows)
        {
            foreach (Type i in rows.GetType().GetInterfaces())
                if (i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IEnumerable<>)) return i.GetGenericArguments()[0];
            return null;
        }
    }

    /// <summary>A column that shows the AspectName property of the row's model.</summary>
    public partial class OLVColumn : ColumnHeader
    {
        private int minimumWidth = -1;

        public OLVColumn() { IsEditable = true; IsVisible = true; }

        public OLVColumn(string title, string aspectName) : this()
        {
            Text = title;
            AspectName = aspectName;
        }

        public string AspectName { get; set; }
        [DefaultValue(true)] public bool IsEditable { get; set; }
        [DefaultValue(true)] public bool IsVisible { get; set; }
        public string ToolTipText { get; set; }
        public string HeaderImageKey { get { return ImageKey; } set { ImageKey = value; } }

        /// <summary>The column is never narrower than this (-1: no limit).</summary>
        public int MinimumWidth
        {
            get { return minimumWidth; }
            set { minimumWidth = value; if (minimumWidth > 0 && Width < minimumWidth) Width = minimumWidth; }
        }

        /// <summary>Sizes the column (to its header or its content), then keeps MinimumWidth.</summary>
        public new void AutoResize(ColumnHeaderAutoResizeStyle style)
        {
            ObjectListView olv = ListView as ObjectListView;
            if (olv != null && Index >= 0 && style != ColumnHeaderAutoResizeStyle.None)
            {
                // Widths here come from TextRenderer measurements plus 14 pixels. Windows Forms'
                // ColumnHeader.AutoResize lets the native list view size the column, so the result
                // here can be a few pixels off from what Windows would pick.
                int w = TextRenderer.MeasureText(Text ?? "", olv.Font).Width + 14;
                // HeaderSize: as Windows does, the wider of header and content
                {
                    if (style == ColumnHeaderAutoResizeStyle.ColumnContent) w = 0;
                    foreach (ListViewItem item in olv.Items)
                        w = Math.Max(w, TextRenderer.MeasureText(item.SubItems.Count > Index ? item.SubItems[Index].Text : "", olv.Font).Width + 14);
                    if (Index == 0 && olv.SmallImageList != null) w += olv.SmallImageList.ImageSize.Width;
                }
                Width = w;
            }
            if (minimumWidth > 0 && Width < minimumWidth) Width = minimumWidth;
        }

        /// <summary>The aspect value of a model: a property, field or System.Data.DataRowView column of that name.</summary>
        public virtual object GetValue(object rowObject)
        {
            if (rowObject == null || string.IsNullOrEmpty(AspectName)) return null;
            System.Data.DataRowView drv = rowObject as System.Data.DataRowView;
            if (drv != null) return drv.Row.Table.Columns.Contains(AspectName) ? drv[AspectName] : null;
            object value = rowObject;
            foreach (string part in AspectName.Split('.')) // a dotted name reads a nested member (DrawingFinder)
            {
                if (value == null) return null;
                PropertyDescriptor pd = TypeDescriptor.GetProperties(value).Find(part, true);
                System.Reflection.FieldInfo fi = pd == null ? value.GetType().GetField(part) : null;
                value = pd != null ? pd.GetValue(value) : fi == null ? null : fi.GetValue(value);
            }
            return value;
        }

        public virtual string GetStringValue(object rowObject)
        {
            object v = GetValue(rowObject);
            if (AspectToStringConverter != null) return AspectToStringConverter(v); // DrawingFinder
            return v == null || v is DBNull ? "" : Convert.ToString(v);
        }

        /// <summary>Writes an edited value back into the model (when the aspect can be written).</summary>
        public virtual void PutValue(object rowObject, object newValue)
        {
            if (rowObject == null || string.IsNullOrEmpty(AspectName)) return;
            System.Data.DataRowView drv = rowObject as System.Data.DataRowView;
            if (drv != null) { drv[AspectName] = newValue; return; }
            PropertyDescriptor pd = TypeDescriptor.GetProperties(rowObject).Find(AspectName, true);
            if (pd != null && !pd.IsReadOnly)
                pd.SetValue(rowObject, newValue == null || pd.PropertyType.IsInstanceOfType(newValue) ? newValue : Convert.ChangeType(newValue, pd.PropertyType));
        }
    }

    /// <summary>A row of an ObjectListView; RowObject is its model.</summary>
    public partial class OLVListItem : ListViewItem
    {
        public OLVListItem(object rowObject) { RowObject = rowObject; }
        public object RowObject { get; set; }
    }

    /// <summary>Data of a cell edit.</summary>
    public partial class CellEditEventArgs : EventArgs
    {
        public CellEditEventArgs(OLVColumn column, Control control, Rectangle cellBounds, OLVListItem item, int subItemIndex)
        {
            Column = column; Control = control; CellBounds = cellBounds; ListViewItem = item; SubItemIndex = subItemIndex;
        }
        public OLVColumn Column { get; private set; }
        public Control Control { get; set; }
        public Rectangle CellBounds { get; private set; }
        public OLVListItem ListViewItem { get; private set; }
        public int SubItemIndex { get; private set; }
        public object RowObject { get { return ListViewItem == null ? null : ListViewItem.RowObject; } }
        public object Value { get; set; }
        public object NewValue { get; set; }
        public bool Cancel { get; set; }
    }

    /// <summary>Data of an event on a cell (Item and Model null: below the rows).</summary>
    public partial class CellEventArgs : EventArgs
    {
        public ObjectListView ListView { get; set; }
        public OLVListItem Item { get; set; }
        public object Model { get; set; }
        public OLVColumn Column { get; set; }
        public int ColumnIndex { get; set; }
        public int RowIndex { get; set; }
        public Point Location { get; set; }
        public bool Handled { get; set; }
    }

    /// <summary>Data of a right click on a cell (Model null: below the rows).</summary>
    public partial class CellRightClickEventArgs : CellEventArgs
    {
        public ContextMenuStrip MenuStrip { get; set; }
    }
}

// Stand-in for ObjectListView (BrightIdeasSoftware, not served; not rebuilt): the members
// DrawingFinder's ObjectListViewHelper calls: check boxes with CheckAll/CheckedObjects, the
// FormatRow/FormatCell events, and per column Groupable, AspectToStringConverter and ImageGetter.
// An image key is shown as the row's image in the first column and as the text of an empty cell
// elsewhere (a ListView has no sub-item images).
using System;
using System.Collections;
using System.Windows.Forms;

namespace BrightIdeasSoftware
{
    public delegate object ImageGetterDelegate(object rowObject);
    public delegate string AspectToStringConverterDelegate(object value);

    public partial class ObjectListView
    {
        public event EventHandler<FormatRowEventArgs> FormatRow;
        public event EventHandler<FormatCellEventArgs> FormatCell;

        /// <summary>The models of the checked rows.</summary>
        [System.ComponentModel.Browsable(false)]
        public IList CheckedObjects
        {
            get
            {
                var list = new ArrayList();
                foreach (ListViewItem item in Items)
                    if (item.Checked && item is OLVListItem) list.Add(((OLVListItem)item).RowObject);
                return list;
            }
        }

        public void CheckAll()
        {
            foreach (ListViewItem item in Items) item.Checked = true;
        }

        /// <summary>Images and formatting of a row, after its texts are filled.</summary>
        private void FormatItem(OLVListItem item)
        {
            for (int c = 0; c < Columns.Count; c++)
            {
                OLVColumn col = Columns[c] as OLVColumn;
                if (col == null || col.ImageGetter == null) continue;
                string key = Convert.ToString(col.ImageGetter(item.RowObject));
                if (c == 0) item.ImageKey = key;
                else if (c < item.SubItems.Count && string.IsNullOrEmpty(item.SubItems[c].Text)) item.SubItems[c].Text = key;
            }
            var rowArgs = new FormatRowEventArgs { ListView = this, Item = item, Model = item.RowObject };
            FormatRow?.Invoke(this, rowArgs);
            if (!rowArgs.UseCellFormatEvents || FormatCell == null) return;
            item.UseItemStyleForSubItems = false;
            for (int c = 0; c < Columns.Count && c < item.SubItems.Count; c++)
            {
                var sub = item.SubItems[c];
                sub.ForeColor = item.ForeColor;
                sub.BackColor = item.BackColor;
                FormatCell(this, new FormatCellEventArgs { ListView = this, Item = item, Model = item.RowObject, Column = Columns[c] as OLVColumn, ColumnIndex = c, SubItem = sub });
            }
        }
    }

    public partial class OLVColumn
    {
        public bool Groupable { get; set; }
        public AspectToStringConverterDelegate AspectToStringConverter { get; set; }
        public ImageGetterDelegate ImageGetter { get; set; }
    }

    public partial class FormatRowEventArgs : EventArgs
    {
        public ObjectListView ListView { get; set; }
        public OLVListItem Item { get; set; }
        public object Model { get; set; }
        /// <summary>Set by the handler: FormatCell is raised for every cell of this row.</summary>
        public bool UseCellFormatEvents { get; set; }
    }

    public partial class FormatCellEventArgs : FormatRowEventArgs
    {
        public OLVColumn Column { get; set; }
        public int ColumnIndex { get; set; }
        public ListViewItem.ListViewSubItem SubItem { get; set; }
    }
}

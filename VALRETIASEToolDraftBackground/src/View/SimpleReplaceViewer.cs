/*
 * Shows sheet background replacement rows in an ObjectListView, using icons, colours and tooltips
 * to flag new sheets, unmatched sheets and sheets with several template candidates, and attaches
 * no cell edit handlers. InitializeViewer has to run before anything else: it keeps the control,
 * wires the tooltip, builds the columns from _ColumnInfos with the saved widths and visibility,
 * and attaches the row and cell format handlers. SetModelData then fills the list, and
 * SaveUserState writes the current widths and visibility back into the private options by column
 * index. Rows are read as SheetReplaceInfo, and most handlers branch on how many entries its
 * Replacements list holds.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using BrightIdeasSoftware;
using VALRETIA.Framework.Text;
using VALRETIA.SolidEdge.Extensions;


namespace VALRETIA.SETool.DraftBackground.View
{
    /// <summary>
    /// Read-only variant of the replace list with no cell editing; several candidates are shown
    /// with a highlight and a tooltip only.
    /// </summary>
    class SimpleReplaceViewer : IReplaceViewer
    {
        #region Member fields

        /// <summary>
        /// Shares its order and saved-state layout with the editable viewer, since both read and
        /// write the same width and visibility lists.
        /// </summary>
        private List<ListColumnInfo> _ColumnInfos = new List<ListColumnInfo>
        {
                   new ListColumnInfo(ListColumnInfo.EColumns.CurrentBackground, "CurrentName", 0, 100, true),
                   new ListColumnInfo(ListColumnInfo.EColumns.CurrentDescription, "CurrentDescription", 2, 150, true),
                   new ListColumnInfo(ListColumnInfo.EColumns.TemplateBackground, "ReplaceName",1 ,100, true),
                   new ListColumnInfo(ListColumnInfo.EColumns.TemplateDescription, "ReplaceDescription", 3 ,150, true)
        };

        /// <summary>
        /// Assigned only in InitializeViewer, and every setup, save and data method reads it.
        /// </summary>
        private ObjectListView _ObjListView;
        private MyProgramOptions _Options;
        private NLS _Language;
        private ImageList _SmallImages;

        #endregion

        #region constructors

        public SimpleReplaceViewer()
        {

        }

        /// <summary>
        /// Stores the options, translations and images; the control itself comes later through
        /// InitializeViewer.
        /// </summary>
        public SimpleReplaceViewer
                (MyProgramOptions toolOptions
            , NLS toolLanguage
            , ImageList smallImages)
        {
            _Options = toolOptions;
            _Language = toolLanguage;
            _SmallImages = smallImages;
        }

        public void InitializeViewer(ObjectListView olvControl)
        {

            _ObjListView = olvControl;

            // Columns have to exist before SetupListView runs, and RestoreTableState inside
            // SetupColumns must run before SaveTableState, which relies on the saved lists it
            // fills.
            SetupTooltips();
            SetupColumns();
            SetupDecorations();
            SetupListView();
        }

        public void SaveUserState()
        {
            SaveTableState();
        }

        /// <summary>
        /// Replaces every row with the given list; each item is later read as a SheetReplaceInfo by
        /// the image getters, formatters and tooltip.
        /// </summary>
        public void SetModelData(List<IReplaceInfo> displayList)
        {

            _ObjListView.SetObjects(displayList);

            _ObjListView.CheckAll();

        }

        #endregion

        #region Setup functions

        private void SetupListView()
        {
            _ObjListView.CheckBoxes = false;
            _ObjListView.FullRowSelect = true;
            _ObjListView.ShowGroups = false;
            _ObjListView.FormatRow += olv_FormatRow;
            _ObjListView.FormatCell += olv_FormatCell;

        }

        private void SetupControls()
        {
        }

        /// <summary>
        /// Every column is removed and rebuilt, so calling this twice does not duplicate columns.
        /// </summary>
        private void SetupColumns()
        {
            _ObjListView.AllColumns.Clear();
            RestoreTableState(_ColumnInfos, _Options);

            OLVColumn newCol;

            foreach (var item in _ColumnInfos)
            {
                newCol = new OLVColumn();

                // The format handlers find the template columns by comparing against this enum
                // name.
                newCol.Name = Enum.GetName(typeof(ListColumnInfo.EColumns), item.Index);
                // The header text key comes from LocalIndex, not from list position; for example,
                // the template background entry has LocalIndex 1, so its key is "ListCol1".
                newCol.Text = _Language.NLTranslate("Form1", "ListCol" + item.LocalIndex.ToString());
                newCol.AspectName = item.SourceName;
                newCol.Groupable = false;
                newCol.Sortable = false;
                newCol.MinimumWidth = 50;

                if (item.Index == ListColumnInfo.EColumns.CurrentBackground)
                {
                    newCol.ImageGetter = x =>
                    {
                        SheetReplaceInfo item1 = x as SheetReplaceInfo;

                        // Rows for new sheets show the add icon; every other row returns an empty
                        // key and so shows no image.
                        if (item1.CurrentName == "") return "Add";

                        return "";

                    };
                }

                if (item.Index == ListColumnInfo.EColumns.TemplateBackground)
                {
                    // Checks run in order, so a row with no replacement name shows "Problem" even
                    // if it has several candidates.
                    newCol.ImageGetter = x =>
                    {
                        SheetReplaceInfo item2 = x as SheetReplaceInfo;

                        if (string.IsNullOrEmpty(item2.ReplaceName)) return "Problem";
                        if (item2.Replacements.Count > 1) return "Flash";

                        return "Sheet";

                    };

                }


                newCol.Width = item.Width;
                _ObjListView.AllColumns.Add(newCol);
            }

            _ObjListView.RebuildColumns();

            // Visibility is applied after the first rebuild so hidden columns keep their slot in
            // AllColumns for saving by index.
            for (int i = 0; i < _ObjListView.Columns.Count; i++)
            {
                // The bound relies on the first rebuild having shown all of the new columns, so
                // Columns.Count equals the number of entries in _ColumnInfos at this point.
                _ObjListView.AllColumns[i].IsVisible = _ColumnInfos[i].IsVisible;
            }

            _ObjListView.RebuildColumns();

        }

        private void SetupDecorations()
        {
            // Put a border around the cell being edited
            this._ObjListView.AddDecoration(new EditingCellBorderDecoration(useLightBrush: true));
        }

        private void SetupTooltips()
        {

            _ObjListView.CellToolTipShowing +=
                (sender, e) =>
                {
                    // Unlike the format handlers, which skip other types through as and a null
                    // check, this direct cast expects every row model to be a SheetReplaceInfo.
                    SheetReplaceInfo rowObj = (SheetReplaceInfo)e.Model;

                    e.Title = _Language.NLTranslate("Form1", "BackgroundUpdater");
                    e.BackColor = Color.LightYellow;
                    e.IsBalloon = true;

                    if (rowObj.CurrentName != "" && rowObj.Replacements.Count == 0)
                    {
                        e.Text = _Language.NLTranslate("Form1", "SheetReplaceUnknown", rowObj.CurrentName, rowObj.CurrentDescription);
                        e.StandardIcon = ToolTipControl.StandardIcons.Warning;
                    }

                    // For example, Replacements holding "A3" and "A4" gives the translated choice
                    // text followed by "\n- A3\n- A4". A row with exactly one candidate, or with
                    // an empty current name, leaves Text unchanged.
                    if (rowObj.CurrentName != "" && rowObj.Replacements.Count > 1)
                    {
                        e.Text = _Language.NLTranslate("Form1", "SheetReplaceChoice");
                        foreach (var item in rowObj.Replacements)
                        {
                            e.Text += "\n- " + item;
                        }

                        e.StandardIcon = ToolTipControl.StandardIcons.Info;
                    }
                };

        }


        #endregion

        #region Column state

        /// <summary>
        /// Copies saved widths and visibility into the column infos, and may also change the saved
        /// lists themselves, which live in the shared private options.
        /// </summary>
        private void RestoreTableState(List<ListColumnInfo> columnInfos, MyProgramOptions options)
        {
            ToolPrivateOptions topt = options.PrivateConfig;

            // Resets both saved lists to the defaults when either is too short, keeping index
            // access below in range. A saved width of 0 is raised to 10.
            if (topt.ColWidthList.Count < columnInfos.Count
                || topt.ColVisibleList.Count < columnInfos.Count)
            {
                topt.ColWidthList.Clear();
                topt.ColVisibleList.Clear();
                foreach (var item in columnInfos)
                {
                    topt.ColWidthList.Add(item.Width);
                    topt.ColVisibleList.Add(item.IsVisible);
                }
            }

            for (int i = 0; i < columnInfos.Count; i++)
            {
                // The raised value is written back into the saved list as well. For example, saved
                // widths 80, 0, 120, 150 become 80, 10, 120, 150, and the second column is built
                // 10 wide.
                if (topt.ColWidthList[i] == 0) topt.ColWidthList[i] = 10;
                columnInfos[i].SetWidth(topt.ColWidthList[i]);
                columnInfos[i].SetVisible(topt.ColVisibleList[i]);
            }

        }

        /// <summary>
        /// Index i addresses AllColumns, which keeps hidden columns in their build order, so entry
        /// i in _ColumnInfos, AllColumns and both saved lists always describe the same column.
        /// </summary>
        private void SaveTableState()
        {
            ToolPrivateOptions topt = _Options.PrivateConfig;

            for (int i = 0; i < _ColumnInfos.Count; i++)
            {
                _ColumnInfos[i].SetWidth(_ObjListView.AllColumns[i].Width);
                _ColumnInfos[i].SetVisible(_ObjListView.AllColumns[i].IsVisible);
                topt.ColWidthList[i] = _ColumnInfos[i].Width;
                topt.ColVisibleList[i] = _ColumnInfos[i].IsVisible;
            }


        }

        #endregion

        #region List decorations

        private void olv_FormatRow(object sender, FormatRowEventArgs e)
        {
            SheetReplaceInfo replaceInfo = e.Model as SheetReplaceInfo;

            if (replaceInfo == null) return;

            // The list view itself never enables cell format events here, so olv_FormatCell runs
            // only for rows that this handler switches on.
            if (replaceInfo.Replacements.Count > 1)
            {
                e.UseCellFormatEvents = true;
            }

            if (string.IsNullOrEmpty(replaceInfo.ReplaceName))
            {
                // In this viewer an unmatched row is shown light blue rather than in the warning
                // colour.
                e.Item.BackColor = Color.LightBlue;
                return;
            }


        }

        private void olv_FormatCell(object sender, FormatCellEventArgs e)
        {
            // Only the template name and template description cells are coloured; every other
            // column returns at once.
            if (e.Column.Name != Enum.GetName(typeof(ListColumnInfo.EColumns), ListColumnInfo.EColumns.TemplateBackground)
                && e.Column.Name != Enum.GetName(typeof(ListColumnInfo.EColumns), ListColumnInfo.EColumns.TemplateDescription))
            { return; }

            SheetReplaceInfo replaceInfo = e.Model as SheetReplaceInfo;

            if (replaceInfo == null) return;

            // The highlight uses the same condition as the "Flash" icon and the choice tooltip, so
            // those three always mark the same rows.
            if (replaceInfo.Replacements.Count > 1)
            {
                e.SubItem.BackColor = Color.YellowGreen;
                e.SubItem.ForeColor = Color.Black;
            }
        }
        #endregion
    }


}

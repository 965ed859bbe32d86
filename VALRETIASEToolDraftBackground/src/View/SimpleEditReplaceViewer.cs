/*
 * Shows sheet replacement rows in an ObjectListView and lets the user choose among several
 * template backgrounds for a row. InitializeViewer takes the control and sets up tooltips,
 * columns, decorations and events in that order. SetModelData fills the list, and SaveUserState
 * writes column widths and visibility back to the private options. Column widths and visibility
 * are read from the options before the columns are built. Picking a value in the template column
 * writes straight into the row's SheetReplaceInfo, and the parent form is then told to update.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using BrightIdeasSoftware;
using VALRETIA.Framework.Text;
using VALRETIA.SolidEdge.Extensions;


namespace VALRETIA.SETool.DraftBackground.View
{
    class SimpleEditReplaceViewer : IReplaceViewer
    {
        #region Member fields

        /// <summary>
        /// The order matters: stored option lists, saved state and list setup all address columns
        /// by their position in this list, where TemplateBackground sits at index 2.
        /// </summary>
        private List<ListColumnInfo> _ColumnInfos = new List<ListColumnInfo>
        {
                   new ListColumnInfo(ListColumnInfo.EColumns.CurrentBackground, "CurrentName", 0, 100, true),
                   new ListColumnInfo(ListColumnInfo.EColumns.CurrentDescription, "CurrentDescription", 2, 150, true),
                   new ListColumnInfo(ListColumnInfo.EColumns.TemplateBackground, "ReplaceName",1 ,100, true),
                   new ListColumnInfo(ListColumnInfo.EColumns.TemplateDescription, "ReplaceDescription", 3 ,150, true)
        };

        private ObjectListView _ObjListView;
        private MyProgramOptions _Options;
        private NLS _Language;
        private ImageList _SmallImages;

        #endregion

        #region constructors

        private SimpleEditReplaceViewer()
        {

        }

        public SimpleEditReplaceViewer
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

            // SetupColumns must run before SetupListView, which reads AllColumns[2] and would
            // throw if the columns were not yet built.
            SetupTooltips();
            SetupColumns();
            SetupDecorations();
            SetupListView();
        }

        public void SaveUserState()
        {
            SaveTableState();
        }

        public void SetModelData(List<IReplaceInfo> displayList)
        {

            // Replaces all shown rows with the given list and marks each one as checked.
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
            // Index 2 is the TemplateBackground column in the order of _ColumnInfos, and the whole
            // cell is used for the combo box editor.
            _ObjListView.AllColumns[2].CellEditUseWholeCell =true;
            _ObjListView.CellEditStarting += olv_CellEditStarting;
            _ObjListView.CellEditFinishing += olv_CellEditFinishing;
            _ObjListView.CellEditValidating += olv_CellEditValidating;
            _ObjListView.UseCellFormatEvents = true;
            // A single click on an editable cell starts editing. Only the template column is
            // editable, and CellEditStarting cancels rows that offer no choice.
            _ObjListView.CellEditActivation = ObjectListView.CellEditActivateMode.SingleClick;
            _ObjListView.FormatRow += olv_FormatRow;
            _ObjListView.FormatCell += olv_FormatCell;



        }

        private void SetupControls()
        {
        }

        private void SetupColumns()
        {

            // Widths and visibility are restored into _ColumnInfos before the columns are built
            // from it.
            _ObjListView.AllColumns.Clear();
            RestoreTableState(_ColumnInfos, _Options);

            OLVColumn newCol;

            foreach (var item in _ColumnInfos)
            {
                newCol = new OLVColumn();

                newCol.Name = Enum.GetName(typeof(ListColumnInfo.EColumns), item.Index);
                // The header text is looked up by the column's local index, for example key
                // "ListCol2" for a LocalIndex of 2.
                newCol.Text = _Language.NLTranslate("Form1", "ListCol" + item.LocalIndex.ToString());
                // AspectName binds the column to the SheetReplaceInfo property of that name.
                newCol.AspectName = item.SourceName;
                newCol.Groupable = false;
                newCol.Sortable = false;
                newCol.MinimumWidth = 50;

                newCol.IsEditable = false;

                if (item.Index == ListColumnInfo.EColumns.CurrentBackground)
                {
                    // Picks an image key for the current column. An empty current name gives
                    // "Add", a missing replacement gives "Problem", and otherwise the colour shows
                    // whether the current background is in use. The checks run in order, so a row
                    // with an empty CurrentName shows "Add" even when it has no replacement.
                    newCol.ImageGetter = x =>
                    {
                        SheetReplaceInfo item1 = x as SheetReplaceInfo;

                        if (item1.CurrentName == "") return "Add";
                        if (string.IsNullOrEmpty(item1.ReplaceName)) return "Problem";
                        if(item1.IsCurrentUsed) return "CheckBlue";

                        return "CheckGreen";

                    };
                }

                if (item.Index == ListColumnInfo.EColumns.TemplateBackground)
                {
                    // A row with more than one replacement shows the "Edit" image, marking that a
                    // choice can be made.
                    newCol.ImageGetter = x =>
                    {
                        SheetReplaceInfo item2 = x as SheetReplaceInfo;

                        if (string.IsNullOrEmpty(item2.ReplaceName)) return "Problem";
                        if (item2.Replacements.Count > 1) return "Edit";

                        return "Sheet";

                    };

                    newCol.IsEditable = true;
                }


                newCol.Width = item.Width;
                _ObjListView.AllColumns.Add(newCol);
            }

            // The first rebuild fills Columns from AllColumns. The loop then copies the stored
            // visibility by position, and the second rebuild applies it.
            _ObjListView.RebuildColumns();

            for (int i = 0; i < _ObjListView.Columns.Count; i++)
            {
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
            // Only the header at display index 2 gets a tooltip, which names the draft template
            // from the global options and stays up for 10,000 ms.
            _ObjListView.HeaderToolTipShowing +=
                (sender,e) =>
                {
                    if (e.Column.Index != 2) return;

                    e.Title = _Language.NLTranslate("Form1", "BackgroundUpdater");
                    e.StandardIcon = ToolTipControl.StandardIcons.Info;
                    e.AutoPopDelay = 10000;
                    e.Text = _Language.NLTranslate("Form1", "TemplateHeader", _Options.GlobalConfig.DraftTemplate);


                };


            _ObjListView.CellToolTipShowing +=
                (sender, e) =>
                {
                    // A row with a current name but no replacement gets a warning. A row with
                    // several replacements lists them, one per line after "- ", so choices "A" and
                    // "B" add "\n- A\n- B". Other rows keep the default text.
                    SheetReplaceInfo rowObj = (SheetReplaceInfo)e.Model;

                    e.Title = _Language.NLTranslate("Form1", "BackgroundUpdater");
                    e.BackColor = Color.LightYellow;
                    e.IsBalloon = true;

                    if (rowObj.CurrentName != "" && rowObj.Replacements.Count == 0)
                    {
                        e.Text = _Language.NLTranslate("Form1", "SheetReplaceUnknown", rowObj.CurrentName, rowObj.CurrentDescription);
                        e.StandardIcon = ToolTipControl.StandardIcons.Warning;
                    }

                    if (rowObj.CurrentName != "" && rowObj.Replacements.Count > 1)
                    {
                        e.Text = _Language.NLTranslate("Form1", "SheetReplaceChoice");
                        foreach (var item in rowObj.Replacements)
                        {
                            e.Text += "\n- "+ item;
                        }

                        e.StandardIcon = ToolTipControl.StandardIcons.Info;
                    }
                };

        }


        #endregion

        #region Column state

        private void RestoreTableState(List<ListColumnInfo> columnInfos, MyProgramOptions options)
        {
            ToolPrivateOptions topt = options.PrivateConfig;

            // If either stored list is shorter than the column list, both are reset to the
            // defaults from _ColumnInfos, which keeps the indexes below in range.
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
                // A stored width of 0 is raised to 10, so a column is never restored at zero
                // width.
                if (topt.ColWidthList[i] == 0) topt.ColWidthList[i] = 10;
                columnInfos[i].SetWidth(topt.ColWidthList[i]);
                columnInfos[i].SetVisible(topt.ColVisibleList[i]);
            }

        }

        private void SaveTableState()
        {
            ToolPrivateOptions topt = _Options.PrivateConfig;

            // Reads the live widths and visibility from AllColumns by position and stores them in
            // both _ColumnInfos and the options. It relies on RestoreTableState having sized the
            // option lists.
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

            if(replaceInfo == null) return;

            // Rows with several choices use per-cell formatting, which olv_FormatCell handles.
            if (replaceInfo.Replacements.Count > 1)
            {
                e.UseCellFormatEvents = true;
            }

            // Rows with no replacement get a light red background.
            if (string.IsNullOrEmpty(replaceInfo.ReplaceName))
            {
                e.Item.BackColor = Color.MistyRose;
                return;
            }


        }

        private void olv_FormatCell(object sender, FormatCellEventArgs e)
        {
            // Only the two template columns are coloured, and rows with more than one replacement
            // get yellow-green cells with black text.
            if (e.Column.Name != Enum.GetName(typeof(ListColumnInfo.EColumns), ListColumnInfo.EColumns.TemplateBackground)
                && e.Column.Name != Enum.GetName(typeof(ListColumnInfo.EColumns), ListColumnInfo.EColumns.TemplateDescription))
            { return; }

            SheetReplaceInfo replaceInfo = e.Model as SheetReplaceInfo;

            if (replaceInfo == null) return;

            if (replaceInfo.Replacements.Count > 1)
            {
                e.SubItem.BackColor = Color.YellowGreen;
                e.SubItem.ForeColor = Color.Black;
            }
        }

        #endregion

        #region Cell editing

        void olv_CellEditStarting(object sender, CellEditEventArgs e)
        {
            // Only the template column gets a custom editor, and rows with one or no replacement
            // are not editable.
            if (e.Column.Name != Enum.GetName(typeof(ListColumnInfo.EColumns), ListColumnInfo.EColumns.TemplateBackground))
                return;

            SheetReplaceInfo ReplaceInfoToEdit = (SheetReplaceInfo)e.RowObject;

            if(ReplaceInfoToEdit.Replacements.Count <= 1) { e.Cancel = true; return; } 

            ComboBox cb = new ComboBox();
            cb.Bounds = e.CellBounds;
            cb.Font = ((ObjectListView)sender).Font;
            cb.DropDownStyle = ComboBoxStyle.DropDownList;


            cb.Items.AddRange(ReplaceInfoToEdit.Replacements.ToArray());
            // SelectedIndex becomes -1 when the current ReplaceName is not among the replacements,
            // which leaves the box empty.
            cb.SelectedIndex = ReplaceInfoToEdit.Replacements.IndexOf(ReplaceInfoToEdit.ReplaceName);

            // Each selection writes into the row at once. Replacements and ReplacementDescriptions
            // are parallel lists: picking "B" from ["A", "B"] gives index 1, so
            // ReplacementDescriptions[1] becomes the description.
            cb.SelectedIndexChanged += (o,args) => 
                {                    
                    ReplaceInfoToEdit.ReplaceName = (string)cb.SelectedItem;
                    ReplaceInfoToEdit.ReplaceDescription = ReplaceInfoToEdit.ReplacementDescriptions[ReplaceInfoToEdit.Replacements.IndexOf(ReplaceInfoToEdit.ReplaceName)];   
                };

            // Put the combo box into the e.Control slot in the event parameter. 
            e.Control = cb;
        }

        void olv_CellEditValidating(object sender, CellEditEventArgs e)
        {
        }

        void olv_CellEditFinishing(object sender, CellEditEventArgs e)
        {
            // After the row is refreshed and the parent form recalculates, setting Cancel stops
            // the list from writing the editor's value back through the aspect. The combo box has
            // already updated the model.
            if (e.Column.Name != Enum.GetName(typeof(ListColumnInfo.EColumns), ListColumnInfo.EColumns.TemplateBackground))
                return;

            ((ObjectListView) sender).RefreshItem(e.ListViewItem);

            (((ObjectListView)sender).Parent as SEUpdaterForm1).UpdateData();

            e.Cancel = true;

        }

        #endregion


    }


}

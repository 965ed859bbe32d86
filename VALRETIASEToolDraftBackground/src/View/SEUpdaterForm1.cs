/*
 * Dialog that lists how a document's sheets map to a template's sheets, lets the user pick a
 * compare mode and whether template-only sheets are added, and applies the template on OK. The
 * host calls SetDialogInfo and sets Updater and ReplaceViewer before showing it. Load translates
 * the controls, fills the compare-mode list and places the form. Every mode change or add/no-add
 * change reconfigures the BackgroundUpdater and rebuilds the rows through FillFormData, which
 * hands them to the viewer. _Replaces holds the rows last built and is written back to the updater
 * before an update.
 */
using VALRETIA.Framework.Text;
using VALRETIA.SETool.DraftBackground.Model;
using VALRETIA.SolidEdge.Model.SESheets1;
using VALRETIA.ToolsBase;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace VALRETIA.SETool.DraftBackground.View
{
    internal partial class SEUpdaterForm1 : Form, IDialog
    {
        /// <summary>
        /// Supplies the BackgroundUpdater and PropertyUpdater used here and runs the update itself.
        /// </summary>
        private DocumentUpdater _Updater;
        /// <summary>
        /// Shows the rows in the list and saves its own state when the form closes.
        /// </summary>
        private IReplaceViewer _ReplaceViewer;
        log4net.ILog _logger;
        IDialog.DialogDisplayInformation _DialogInfo;
        CommandHandler _ToolCommandHandler;
        MyProgramOptions _Opts;

        /// <summary>
        /// Reset on Load and on closing, and set again once FillFormData has built rows or the form
        /// becomes visible.
        /// </summary>
        bool _FormDataLoaded;
        /// <summary>
        /// Rows currently shown: the updater's list, plus template-only sheets when adding is on.
        /// It is emptied when the updater reports a problem.
        /// </summary>
        List<IReplaceInfo> _Replaces;

        /// <summary>
        /// Must run before the form loads, because Load, closing and every handler read the command
        /// handler, its options and the stored dialog placement.
        /// </summary>
        public void SetDialogInfo(CommandHandler commandHandler, IDialog.DialogDisplayInformation dialogInfo)
        {
            _ToolCommandHandler = commandHandler;
            _DialogInfo = dialogInfo;
            _Opts = commandHandler.ToolOptions as MyProgramOptions;
        }

        public IDialog.DialogDisplayInformation GetDialogInfo(CommandHandler commandHandler)
        {
            return _DialogInfo;
        }

        /// <summary>
        /// Update all display strings (and form colors) in the user interface.
        /// </summary>
        public void UpdateFormDisplay()
        {
            FillFormData(_ToolCommandHandler.ToolNls);
        }


        public SEUpdaterForm1()
        {
            InitializeComponent();
            _logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
        }

        public DocumentUpdater Updater
        {
            get { return _Updater; }
            set
            {
                _Updater = value;
                // Each non-null assignment subscribes UpdateStatus to the updater's progress
                // event, so progress reports reach the status bar.
                if (_Updater != null)
                {
                    _Updater.OnUpdateStatus += UpdateStatus;
                }

            }
        }
        public IReplaceViewer ReplaceViewer
        {
            get
            {
                return _ReplaceViewer;
            }
            set
            {
                _ReplaceViewer = value;
            }
        }
        private void Form1_Load(object sender, EventArgs e)
        {
            this.Text = _ToolCommandHandler.CmdDefinition.CommandText;
            // FormInitialization sets the compare-mode selection, which raises
            // SelectedIndexChanged and so fills the rows through FillFormData before the form is
            // placed.
            FormInitialization(_ToolCommandHandler.ToolNls, _Opts);
            MoveFormToPosition(_ToolCommandHandler, _DialogInfo, false);

            _FormDataLoaded = false;
        }
        private void Form1_FormClosing(object sender, FormClosingEventArgs e)
        {
            _FormDataLoaded = false;
            // The position is stored and the viewer state saved before the behavior is stopped and
            // the command terminated.
            StoreCurrentFormPosition(_ToolCommandHandler, _DialogInfo);
            ReplaceViewer.SaveUserState();
            _ToolCommandHandler.BehaviorHnd.SwitchState(BehaviorHandler.ESwitchTransition.Stop);
            _ToolCommandHandler.Parent.TerminateCommand();
        }
        private void Form1_VisibleChanged(object sender, EventArgs e)
        {
            if (this.Visible)
            {
                if (!_FormDataLoaded)
                {
                    _FormDataLoaded = true;
                }
            }
            else
            {
                StoreCurrentFormPosition(_ToolCommandHandler, _DialogInfo);
            }

        }

        private void ButtonInfo_Click(object sender, EventArgs e)
        {
            string report = ReportUpdater(Updater, _Replaces, _ToolCommandHandler.ToolNls);
            // The info window opens 10 pixels right of and 50 below the list's top-left corner,
            // counted from the form's location; with the form at (100, 200) and the list at (0,
            // 38) it opens at (110, 288).
            var infoForm = new InfoForm
            {
                InfoText = { Text = report },
                Text = _ToolCommandHandler.ToolNls.NLTranslate("InfoForm", "Title"),
                StartPosition = FormStartPosition.Manual,
                Location = new Point(Location.X + OLVSheetList.Left + 10, Location.Y + OLVSheetList.Top + 50)
            };
            infoForm.ShowDialog(this);
        }

        private void ButtonOK_Click(object sender, EventArgs e)
        {
            // OK stays disabled after an update until a later FillFormData run enables it again.
            ButtonOK.Enabled = false;
            ITemplateUpdater bgupdater = Updater.GetUpdater<BackgroundUpdater>();

            // The shown rows are pushed back into the updater before the update, and _Replaces
            // then takes the updater's own list.
            bgupdater.UpdateReplaces(_Replaces);
            _Replaces = bgupdater.ReplaceList;

            Updater.UpdateFromTemplate();

            ProgressStatus.Text = _ToolCommandHandler.ToolNls.NLTranslate("Form1", "ProgressEnd");

            // Nach erfolgreichem Update den Formular/Zeichnungstext updaten

            VALRETIATool.MySheetTextUpdater.UpdateSheetTexts();
        }
        private void CompareMode_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The cast treats the item position as the enum value, so the item order in
            // FormInitialization must match ECompareMode.
            Updater.GetUpdater<BackgroundUpdater>().CompareMode = (SESheetModel.ECompareMode)CompareMode.SelectedIndex;
            FillFormData(_ToolCommandHandler.ToolNls);
        }

        private void NewSheetsAdd_Click(object sender, EventArgs e)
        {
            var bgupdater = Updater.GetUpdater<BackgroundUpdater>();
            // With adding on, GetReplaceViewModel appends template-only sheets; the split button
            // takes the chosen item's image so that it shows the current setting.
            bgupdater.AddNewSheets = true;
            AddNewSheets.Image = NewSheetsAdd.Image;
            bgupdater.CompareMode = (SESheetModel.ECompareMode)CompareMode.SelectedIndex;
            FillFormData(_ToolCommandHandler.ToolNls);
        }

        private void NewSheetsNoAdd_Click(object sender, EventArgs e)
        {
            // Same steps as NewSheetsAdd_Click but with adding turned off, so the template-only
            // rows drop out.
            var bgupdater = Updater.GetUpdater<BackgroundUpdater>();
            bgupdater.AddNewSheets = false;
            AddNewSheets.Image = NewSheetsNoAdd.Image;
            bgupdater.CompareMode = (SESheetModel.ECompareMode)CompareMode.SelectedIndex;
            FillFormData(_ToolCommandHandler.ToolNls);
        }

        internal void UpdateData()
        {
            // Unlike FillFormData, this skips the updater check: the current rows are pushed to
            // the updater, then rebuilt from it and handed to the viewer.
            ITemplateUpdater bgupdater = Updater.GetUpdater<BackgroundUpdater>();
            bgupdater.UpdateReplaces(_Replaces);

            _Replaces = GetReplaceViewModel(Updater.GetUpdater<BackgroundUpdater>());
            _ReplaceViewer.SetModelData(_Replaces);

        }

        // Private Methods
        private void FormInitialization(NLS toolNLS, MyProgramOptions options)
        {
            this.MinimumSize = new Size(ToolBase.FORM_MIN_WIDTH, ToolBase.FORM_MIN_HEIGHT);

            toolStrip1.ShowItemToolTips = true;

            ButtonOK.Text = toolNLS.NLTranslate("Form1", "ButtonOK");
            // OK stays disabled until FillFormData has built rows.
            ButtonOK.Enabled = false;

            LabelCompareMode.Text = toolNLS.NLTranslate("Form1", "LabelCompareMode");
            // When the configuration does not allow adding background sheets, the split button is
            // hidden and the add setting cannot be changed from this form.
            if (options.GlobalConfig.AddNewBackgroundSheets)
            {
                AddNewSheets.Text = toolNLS.NLTranslate("Form1", "AddSheets");
                NewSheetsAdd.Text = toolNLS.NLTranslate("Form1", "AddNewSheets");
                NewSheetsNoAdd.Text = toolNLS.NLTranslate("Form1", "NoNewSheets");
            }
            else
            {
                AddNewSheets.Visible = false;
            }

            BackgroundUpdater bgupdater = Updater.GetUpdater<BackgroundUpdater>();

            // The image list, whose keys include CheckGreen, Add and Problem, is attached to the
            // list before the viewer is initialized on it.
            this.OLVSheetList.SmallImageList = this.ListViewImages;
            _ReplaceViewer.InitializeViewer(OLVSheetList);
            
            string[] strings = new string[] {
                    toolNLS.NLTranslate("Form1", SESheetModel.ECompareMode.FullCompare.ToString()),
                    toolNLS.NLTranslate("Form1", SESheetModel.ECompareMode.IgnoreSheetName.ToString()),
                    toolNLS.NLTranslate("Form1", SESheetModel.ECompareMode.IgnoreSize.ToString()) };

            // Items are added in ECompareMode order, so index and enum value match; setting
            // SelectedIndex raises SelectedIndexChanged, which fills the rows.
            this.CompareMode.Items.AddRange(strings);
            this.CompareMode.SelectedIndex = (int)bgupdater.CompareMode;

        }
        private void FillFormData(NLS toolNLS)
        {
            ProgressStatus.Text = "";
            ButtonOK.Enabled = false;
            // Any result ordered after NoUpdate stops the fill: a non-empty error message is
            // shown, the rows are emptied and OK stays disabled.
            if (Updater.GetUpdateInformation() > DocumentUpdater.EUpdateResult.NoUpdate)
            {
                if (Updater.ErrorMessage != "")
                {
                    MessageBox.Show(Updater.ErrorMessage, _ToolCommandHandler.CmdDefinition.CommandText);
                }
                _Replaces = new List<IReplaceInfo>();
                return;
            }

            _Replaces = GetReplaceViewModel(Updater.GetUpdater<BackgroundUpdater>());

            // The status text is translated with the row count as argument, template-only rows
            // included.
            ProgressStatus.Text = toolNLS.NLTranslate("Form1", "StatusBar", _Replaces.Count.ToString());
            _ReplaceViewer.SetModelData(_Replaces);

            ButtonOK.Enabled = true;
            _FormDataLoaded = true;
        }

        /// <summary>
        /// Returns a copy of the updater's list, so template-only sheets are appended to the copy
        /// only and repeated calls do not add them again.
        /// </summary>
        private List<IReplaceInfo> GetReplaceViewModel(BackgroundUpdater BGUpdater)
        {
            List<IReplaceInfo> allRows = null;
            allRows = new List<IReplaceInfo>(BGUpdater.ReplaceList);
            // Template-only entries go after all mapped rows, so ReportSheets prints them together
            // under one header; with 3 mapped rows and 2 template-only names this gives 5 rows, or
            // 3 with adding off.
            if (BGUpdater.AddNewSheets)
            {
                foreach (var newname in BGUpdater.NewNamesInTemplate)
                {
                    allRows.Add(newname);
                }
            }
            return allRows;
        }

        private string ReportUpdater(DocumentUpdater updater, List<IReplaceInfo> replaces, NLS toolNLS)
        {
            StringBuilder sb = new StringBuilder();
            // Report order: template title and file name, the managed mode when present, a blank
            // line, the sheet section, then the properties new in the template.
            sb.AppendLine(toolNLS.NLTranslate("InfoForm", "TemplateTitle"));
            sb.AppendLine(updater.TemplateLoader.TemplateFileName);
            if (!string.IsNullOrEmpty(updater.TemplateLoader.ManagedMode))
            {
                sb.AppendLine(Updater.TemplateLoader.ManagedMode);
            }

            sb.AppendLine();
            sb.AppendLine(ReportSheets(replaces, toolNLS));

            ITemplateUpdater propertyupdater = updater.GetUpdater<PropertyUpdater>();
            sb.AppendLine(ReportProperties(propertyupdater.NewNamesInTemplate, _ToolCommandHandler.ToolNls));
            return sb.ToString();
        }
        private string ReportSheets(List<IReplaceInfo> replaces, NLS toolNLS)
        {
            StringBuilder sb = new StringBuilder();
            bool newSheetsSection = false;
            sb.AppendLine(toolNLS.NLTranslate("InfoForm", "SheetReplaceTitle"));
            foreach (var ur in replaces)
            {
                // An empty CurrentName marks a template-only sheet; the header for these rows is
                // printed once, before the first of them.
                if (ur.CurrentName == "")
                {
                    if (!newSheetsSection)
                    {
                        sb.AppendLine("");
                        sb.AppendLine(toolNLS.NLTranslate("InfoForm", "SheetNewInTemplate"));
                        newSheetsSection = true;
                    }
                    sb.AppendLine(ur.ReplaceName + " (" + ur.ReplaceDescription + ")");
                }
                else
                {
                    // The number of candidate replacements picks the line: 0 reports the sheet as
                    // unknown, 1 as found, and more also lists every candidate. With candidates X
                    // and Y, the found line is followed by the choice header, "  - X" and "  - Y".
                    switch (ur.Replacements.Count)
                    {
                        case 0: sb.AppendLine(toolNLS.NLTranslate("InfoForm", "SheetReplaceUnknown", ur.CurrentName, ur.CurrentDescription)); break;
                        case 1: sb.AppendLine(toolNLS.NLTranslate("InfoForm", "SheetReplaceFound", ur.CurrentName, ur.CurrentDescription, ur.ReplaceName)); break;
                        default:
                            sb.AppendLine(toolNLS.NLTranslate("InfoForm", "SheetReplaceFound", ur.CurrentName, ur.CurrentDescription, ur.ReplaceName));
                            sb.AppendLine(toolNLS.NLTranslate("InfoForm", "SheetReplaceChoice"));
                            foreach (var replacement in ur.Replacements)
                            {
                                sb.AppendLine("  - " + replacement);
                            }
                            break;
                    }
                }
            }
            return sb.ToString();
        }

        private string ReportProperties(List<IReplaceInfo> newList, NLS toolNLS)
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("");
            sb.AppendLine(toolNLS.NLTranslate("InfoForm", "PropertyReplaceTitle"));
            // Each property new in the template is listed with its ReplaceDescription in quotes.
            foreach (var prop in newList)
            {
                sb.AppendLine(prop.ReplaceName + " ('" + prop.ReplaceDescription + "')");
            }
            return sb.ToString();
        }

        private void MoveFormToPosition(CommandHandler toolCommandHandler, IDialog.DialogDisplayInformation dialogInfo, bool changePosition)
        {
            int left = dialogInfo.Left;
            int top = dialogInfo.Top;
            // Stored sizes below the minimum are raised to it and written back; for example, a
            // stored width of 150 with a minimum of 400 becomes 400.
            if (dialogInfo.Width < this.MinimumSize.Width)
            {
                dialogInfo.Width = this.MinimumSize.Width;
            }
            if (dialogInfo.Height < this.MinimumSize.Height)
            {
                dialogInfo.Height = this.MinimumSize.Height;
            }
            this.Width = dialogInfo.Width;
            this.Height = dialogInfo.Height;

            WindowsFormHelper.DefaultLeftOffset = ToolBase.FORM_DEF_X;
            WindowsFormHelper.DefaultTopOffset = ToolBase.FORM_DEF_Y;
            // SetFormMode receives the application, the floating flag and the position by
            // reference; the adjusted position is stored back, and the size is applied again after
            // the call.
            WindowsFormHelper.SetFormMode(this, toolCommandHandler.SEApplication, changePosition, dialogInfo.DialogFloating, ref left, ref top);

            dialogInfo.Left = left;
            dialogInfo.Top = top;
            this.Width = dialogInfo.Width;
            this.Height = dialogInfo.Height;
        }

        private void StoreCurrentFormPosition(CommandHandler toolCommandHandler, IDialog.DialogDisplayInformation dialogInfo)
        {
            int left = 0;
            int top = 0;
            // The helper fills left and top according to the current floating setting; width and
            // height are taken from the form itself.
            WindowsFormHelper.GetCurrentLocation(this, toolCommandHandler.SEApplication, dialogInfo.DialogFloating, ref left, ref top);
            dialogInfo.Left = left;
            dialogInfo.Top = top;
            dialogInfo.Width = this.Width;
            dialogInfo.Height = this.Height;
        }

        private void UpdateStatus(object sender, ProgressEventArgs e)
        {
            SetStatus(e);
        }
        private void SetStatus(ProgressEventArgs progress)
        {
            // Status is a translation key; its translated text is then placed into the
            // ProgressText template.
            string status = _ToolCommandHandler.ToolNls.NLTranslate("Form1", progress.Status);
            ProgressStatus.Text = _ToolCommandHandler.ToolNls.NLTranslate("Form1", "ProgressText", status);
            // The log shows a 1-based step, so index 0 with a maximum of 5 appears as 1 of 5.
            _logger.Debug(string.Format("'{0}' ({1} of {2})", status, progress.Index + 1, progress.Maximum));
            // Refresh repaints the form at once, so the new status shows without waiting for the
            // message loop.
            Refresh();
        }
    }
}

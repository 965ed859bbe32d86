/*
 * Plans and applies the replacement of a draft document's background sheets with the background
 * sheets of a template draft. CalculateReplaceInfos must run first. It reads the background sheets
 * of both documents, marks which current backgrounds a working sheet shows, and has the changer
 * find candidates. It then builds one replace info per current sheet plus a list of template
 * sheets the document lacks. UpdateReplaces feeds the user's choices back into the same changer
 * and rebuilds both lists. UpdateDocumentFromTemplate then replaces and adds sheets through that
 * changer, so the changer, current document, sheet list and usage array are state shared across
 * these calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using log4net;
using VALRETIA.SETool.DraftBackground.View;
using VALRETIA.SolidEdge.Model.SESheets1;
using SolidEdgeFramework_VALRETIA;
using SolidEdgeDraft_VALRETIA;
using System.Windows.Forms;

namespace VALRETIA.SETool.DraftBackground.Model
{
    /// <summary>
    /// Holds the changer and sheet data between the planning call and the update call, so one
    /// instance serves one current document at a time.
    /// </summary>
    class BackgroundUpdater : ITemplateUpdater
    {
        /// <summary>
        /// _Logger
        /// </summary>
        private readonly ILog _Logger;

        /// <summary>
        /// List of replace infos for the current background sheets
        /// </summary>
        private List<IReplaceInfo> _ReplaceList;


        /// <summary>
        /// List of sheets with name and key, which must be added to template
        /// </summary>
        private List<SESheetModel> _NewSheetNamesInTemplate;

        /// <summary>
        /// Enabled for update, can be disabled by selecting no matching template
        /// </summary>
        private bool _IsEnabled;

        
        /// <summary>
        /// Background changer instance with replacement infos
        /// </summary>
        private SEBackgroundSheetChanger _BackgroundChanger;

        /// <summary>
        /// reference to current document
        /// </summary>
        private DraftDocument _CurrentDocument;

        /// <summary>
        /// reference to current document background sheets
        /// </summary>
        private List<SESheetModel> _CurrentBGSheets;
        /// <summary>
        /// Parallel to _CurrentBGSheets by index: entry i is true when some working sheet shows
        /// background i.
        /// </summary>
        private bool [] _CurrentBGSheetUsage;
        /// <summary>
        /// Blocks construction without options.
        /// </summary>
        private BackgroundUpdater() { }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="enabled">Update ist enabled</param>
        /// <param name="opts">References to ToolGlobalOptions</param>
        public BackgroundUpdater(bool enabled, ToolGlobalOptions opts)
        {
            _Logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
            _IsEnabled = enabled;
            // The options are read once here, so later changes to opts do not reach this instance.
            AddNewSheets = opts.AddNewBackgroundSheets;
            AssignNotMatchingSheets = opts.EnableEditOfUnassignedSheets;
            CompareMode = opts.SheetCompareMode;
            _ReplaceList = new List<IReplaceInfo>();
            _NewSheetNamesInTemplate = new List<SESheetModel>();
        }

        public bool AddNewSheets { get; set; }

        public bool AssignNotMatchingSheets { get; private set; }

        /// <summary>
        /// Returns the live list; it is replaced with a new list on each rebuild, so a reference
        /// held by a caller stops tracking later changes.
        /// </summary>
        public List<IReplaceInfo> ReplaceList { get { return _ReplaceList; } }

        public List<IReplaceInfo> NewNamesInTemplate
        {
            get
            {

                // Builds new info objects from the missing template sheets on every read, so edits
                // made to the returned objects are not kept.
                return _NewSheetNamesInTemplate.Select(s => new SheetReplaceInfo(s, false, true)).ToList<IReplaceInfo>();
            }
        }

        public SESheetModel.ECompareMode CompareMode { get; set; }

        /// <summary>
        /// Returns NoUpdate when disabled, NoDocument or NoTemplate when either argument is not a
        /// draft, UpdateFailed on any exception, and Success otherwise.
        /// </summary>
        public DocumentUpdater.EUpdateResult CalculateReplaceInfos(SolidEdgeDocument currentDocument, SolidEdgeDocument templateDocument)
        {
            DocumentUpdater.EUpdateResult ret = DocumentUpdater.EUpdateResult.NoUpdate;
            if (!_IsEnabled)
            {
                _Logger.Info("Update Disabled");
                return ret;
            }
            _Logger.Info("Get replace information");
            try
            {
                // The as cast yields null for a non-draft document, which the checks below turn
                // into a result code.
                _CurrentDocument = currentDocument as DraftDocument;
                DraftDocument templateDraftDocument = templateDocument as DraftDocument;
                if (_CurrentDocument == null)
                {
                    return DocumentUpdater.EUpdateResult.NoDocument;
                }
                if (templateDraftDocument == null)
                {
                    return DocumentUpdater.EUpdateResult.NoTemplate;
                }
                List<SESheetModel> backgroundTemplateSheets = GetBackgroundSheets(templateDraftDocument);
                _Logger.Info(String.Format("Found {0} background sheets in Template: '{1}'", backgroundTemplateSheets.Count, templateDraftDocument.Name));
                _Logger.Info(ReportSheets(backgroundTemplateSheets));

                _CurrentBGSheets = GetBackgroundSheets(_CurrentDocument);
                // Computed from the list just read, so its indexes line up with _CurrentBGSheets
                // for BuildReplaceInfos.
                _CurrentBGSheetUsage = FindUsage(_CurrentBGSheets, _CurrentDocument);
                _Logger.Info(String.Format("Found {0} background sheets in current document: '{1}'", _CurrentBGSheets.Count, _CurrentDocument.Name));
                _Logger.Info(ReportSheets(_CurrentBGSheets));


                _BackgroundChanger = new SEBackgroundSheetChanger(_CurrentDocument, templateDocument.FullName);
                _BackgroundChanger.BackgroundTemplateSheets = backgroundTemplateSheets;
                _BackgroundChanger.SheetCompareMode = CompareMode;
                Section CurrentBackgroundSection = _CurrentDocument.Sections.BackgroundSection;


                // Candidates must exist before CorrectSheetAssignments and BuildReplaceInfos query
                // them by sheet name.
                _BackgroundChanger.FindReplaceCandidates(CurrentBackgroundSection.Sheets, AddNewSheets);
                CorrectSheetAssignments(_BackgroundChanger, _CurrentBGSheets);

                _ReplaceList = BuildReplaceInfos(_BackgroundChanger, _CurrentBGSheets, _CurrentBGSheetUsage, AssignNotMatchingSheets);
                _NewSheetNamesInTemplate = _BackgroundChanger.GetMissingSheetNames(AddNewSheets);
                _Logger.Info("New sheets in template: " + ReportSheets(_NewSheetNamesInTemplate) );
            }
            catch(Exception)
            {
                return DocumentUpdater.EUpdateResult.UpdateFailed;
            }
            
            return DocumentUpdater.EUpdateResult.Success;
        }

        public void UpdateReplaces(List<IReplaceInfo> ReplaceList)
        {
            // Nothing to update before CalculateReplaceInfos has created a changer.
            if (_BackgroundChanger == null)
            {
                return;
            }
            // reset sheet usage in BackroundChanger
            _BackgroundChanger.ResetTemplateUsage();
            foreach (IReplaceInfo info in ReplaceList)
            {
                // Each row's chosen replace name is applied by the current sheet's name and key.
                _BackgroundChanger.SetReplacementSheet(info.CurrentName, info.CurrentKey, info.ReplaceName);
            }

            // Reuses the usage array from the planning call, since the document's working sheets
            // have not been touched in between.
            _ReplaceList = BuildReplaceInfos(_BackgroundChanger, _CurrentBGSheets, _CurrentBGSheetUsage, AssignNotMatchingSheets);
            _NewSheetNamesInTemplate = _BackgroundChanger.GetMissingSheetNames(AddNewSheets);

        }

        /// <summary>
        /// Relies entirely on the changer and document stored by CalculateReplaceInfos, and returns
        /// UpdateFailed if that call never ran.
        /// </summary>
        public DocumentUpdater.EUpdateResult UpdateDocumentFromTemplate(SolidEdgeDocument currentDocument, String templateFileName)
        {
            DocumentUpdater.EUpdateResult ret = DocumentUpdater.EUpdateResult.NoUpdate;
            if (!_IsEnabled)
            {
                _Logger.Info("Update Disabled");
                return DocumentUpdater.EUpdateResult.NoUpdate;
            }
            if (_BackgroundChanger == null)
            {
                return DocumentUpdater.EUpdateResult.UpdateFailed;
            }
            _Logger.Info("Do Updates");
            try
            {

                Section CurrentBackgroundSection = _CurrentDocument.Sections.BackgroundSection;
                // Existing sheets are replaced first, and only then are missing template sheets
                // added.
                ChangeBackgroundSheets(_CurrentDocument, _BackgroundChanger, CurrentBackgroundSection);
                _Logger.Info(String.Format("Add missing background sheets ({0}).", AddNewSheets));
                _BackgroundChanger.AddMissingSheets(AddNewSheets);          
                _Logger.Info(String.Format("Now we have {0} background sheets in document {1}",
                CurrentBackgroundSection.Sheets.Count, _CurrentDocument.Name));
                ret = DocumentUpdater.EUpdateResult.Success;
            }
            catch (Exception ex)
            {
                // Unlike the planning call, this path logs the exception before returning
                // UpdateFailed.
                _Logger.Error(ex);
                return DocumentUpdater.EUpdateResult.UpdateFailed;
            }
            return ret;
        }

        /// <summary>
        /// Wraps each background sheet in a model in document order; the sheet collection is
        /// 1-based, so three sheets are read as Item(1), Item(2) and Item(3).
        /// </summary>
        private List<SESheetModel> GetBackgroundSheets(DraftDocument draftDoc)
        {
            List<SESheetModel> ret = new List<SESheetModel>();
            SectionSheets tempSheets = draftDoc.Sections.BackgroundSection.Sheets;
            for (int i = 1; i <= tempSheets.Count; i++)
            {
                SESheetModel model = new SESheetModel(tempSheets.Item(i));
                ret.Add(model);
            }
            tempSheets = null;
            return ret;
        }

        /// <summary>
        /// Marks a background as used when a working sheet with a visible background refers to it
        /// by name. For example, working sheets showing "B1" and one with a hidden background mark
        /// only "B1". With duplicate names only the first matching index is marked.
        /// </summary>
        private bool [] FindUsage(List<SESheetModel> sheetModels, DraftDocument draftDoc)
        {
            bool [] usage = new bool[sheetModels.Count];
            SectionSheets workingSheets = draftDoc.Sections.WorkingSection.Sheets;
            for (int i = 1; i <= workingSheets.Count; i++)
            {
                if (workingSheets.Item(i).BackgroundVisible)
                {
                    string bakName = workingSheets.Item(i).Background.Name;
                    for (int j = 0; j < sheetModels.Count;j++)
                    {
                        if (sheetModels[j].Name == bakName)
                        {
                            usage[j] = true;
                            break;
                        }
                    }
                }
            }
            return usage;
        }

        /// <summary>
        /// Joins the names with ", ", for example two sheets give "A3, A4", and an empty list gives
        /// an empty string.
        /// </summary>
        private string ReportSheets(List<SESheetModel> sheets)
        {
            StringBuilder builder = new StringBuilder();
            for (int i = 0; i < sheets.Count; i++)
            {
                builder.Append((i == 0 ? "" : ", ") + sheets[i].Name);
            }
            return builder.ToString();
        }

        /// <summary>
        /// Replaces each background sheet in place and logs the outcome; results not listed in the
        /// switch are not logged.
        /// </summary>
        private void ChangeBackgroundSheets(DraftDocument currentDocument, SEBackgroundSheetChanger BackgroundChanger, Section CurrentBackgroundSection)
        {
            foreach(Sheet curSheet in CurrentBackgroundSection.Sheets )
            {
                // Captured before the replace because the sheet may be renamed by it.
                string oldSheetName = curSheet.Name;
                SEBackgroundSheetChanger.EReplaceResult ret = BackgroundChanger.ReplaceBackground(curSheet);
                switch (ret)
                {
                    case SEBackgroundSheetChanger.EReplaceResult.BackgroundReplaced:
                        _Logger.Info("Sheet'" + oldSheetName + "' replaced by '" + curSheet.Name + "'");
                        break;
                    case SEBackgroundSheetChanger.EReplaceResult.BackgroundNotReplaced:
                        _Logger.Warn("No replacement for '" + curSheet.Name + "', not found in template.");
                        break;
                    case SEBackgroundSheetChanger.EReplaceResult.BackgroundSizeChanged:
                        _Logger.Warn("Size changed in '" + curSheet.Name + "'.");
                        break;
                    case SEBackgroundSheetChanger.EReplaceResult.BackgroundRenameFailed:
                        _Logger.Warn("Replace done, but rename of '" + curSheet.Name + "' failed.");
                        break;
                    case SEBackgroundSheetChanger.EReplaceResult.BackgroundReplaceFailed:
                        _Logger.Error("Replace of '" + curSheet.Name + "' failed.");
                        break;
                }
            }
        }


        /// <summary>
        /// Produces one info per current sheet, in the same order. A sheet with no candidates stays
        /// fixed unless assignNotMatchingSheets is on. In that case its choices are a blank model
        /// followed by all template sheets. A sheet with candidates gets those candidates, with the
        /// changer's current replacement as the selection.
        /// </summary>
        private List<IReplaceInfo> BuildReplaceInfos(
            SEBackgroundSheetChanger backgroundChanger,
            List<SESheetModel> currentBGSheets,
            bool[] BGUsage,
            bool assignNotMatchingSheets)
        {
            List<IReplaceInfo> ret = new List<IReplaceInfo>();
            for (int i = 0; i < currentBGSheets.Count; i++)
            {
                SESheetModel currentSheet = currentBGSheets[i];
                // find sheets, which fits the name
                List<SESheetModel> candidates = backgroundChanger.GetCandidateSheetModels(currentSheet.Name);
                if (candidates.Count == 0 && !assignNotMatchingSheets)
                {
                    // no candidates for this sheet, it will not be updated
                    ret.Add(new SheetReplaceInfo(currentSheet, BGUsage[i], false));
                    continue;
                }

                if (candidates.Count == 0)
                {
                    if (assignNotMatchingSheets)
                    {
                        // add empty replace info and all template sheets
                        candidates.Add(new SESheetModel());
                        candidates.AddRange(backgroundChanger.BackgroundTemplateSheets);
                    }

                }

                // At this point we have at least one candidate or assignNotMatchingSheets is enabled,
                // in this case we create a selectable combobox for assign the background
                ret.Add(new SheetReplaceInfo(
                    currentSheet,
                    candidates,
                    BGUsage[i],
                    backgroundChanger.GetReplacementSheet(currentSheet.Name)));


            }

            return ret;
        }

        /// <summary>
        /// Resolves ambiguous matches. When a sheet has more than one candidate and no replacement
        /// yet, the first candidate is chosen. For example, a sheet with candidates "X" and "Y" and
        /// no prior choice is set to "X" and a warning is logged. Sheets with exactly one candidate
        /// are left to the changer.
        /// </summary>
        private void CorrectSheetAssignments(SEBackgroundSheetChanger backgroundChanger, List<SESheetModel> currentBackgroundSheets)
        {
            int count = 1;
            List<string> missingKeyMessages = new List<string>();
            foreach(SESheetModel curSheet in currentBackgroundSheets)
            {
                List<SESheetModel> keyMatches = backgroundChanger.GetCandidateSheetModels(curSheet.Name);
                _Logger.Debug(String.Format("Possible sheet({0}) {1} replacements:", count, curSheet.Name));
                if (keyMatches.Count == 0) { 
                    _Logger.Debug("  Sheet not found in template.");
                    missingKeyMessages.Add(String.Empty);
                }
                else
                {
                    foreach (SESheetModel key in keyMatches)
                    {
                        _Logger.Debug("  " + key.Name);
                    }
                    if (keyMatches.Count > 1 && backgroundChanger.GetReplacementSheet(curSheet.Name) == null)
                    {
                        backgroundChanger.SetReplacementSheet(curSheet.Name, curSheet.Key, keyMatches[0].Name);
                        _Logger.Warn(String.Format("Found {0} matching sheets in template, use {1} for replacement.", keyMatches.Count, keyMatches[0].Name));
                    }
                    // Numbers only the sheets that had matches in the debug output.
                    count++;
                }
            }
        }
    }
}

/*
 * Swaps the background sheets of an open draft document for sheets of a template draft file and
 * adds template sheets that nothing matches. A caller fills BackgroundTemplateSheets and
 * SheetCompareMode, calls FindReplaceCandidates, may override choices with SetReplacementSheet,
 * then calls ReplaceBackground per background sheet and AddMissingSheets. Two pieces of state link
 * these steps: a map from current sheet name to its candidate and chosen templates, and a key
 * array parallel to BackgroundTemplateSheets recording which sheet uses each template.
 * AddMissingSheets reads that array unchecked, so it must already exist.
 */
namespace VALRETIA.SolidEdge.Model.SESheets1
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using SolidEdgeDraft_VALRETIA;
 	using VALRETIA.SolidEdge.Model.Extensions;

    public class SEBackgroundSheetChanger
    {
        /// <summary>
        /// BackgroundSizeChanged means the sheet's unit, paper size or custom width and height
        /// differed from the template and working sheets were resized; BackgroundRenameFailed means
        /// the replace threw with TYPE_E_NAMECONFLICT in the message; BackgroundNotReplaced covers
        /// no chosen template and any other exception.
        /// </summary>
        public enum EReplaceResult
        {
            BackgroundReplaced,
            BackgroundNotReplaced,
            BackgroundSizeChanged,
            BackgroundRenameFailed,
            BackgroundReplaceFailed
        }

        #region Constructors
        private SEBackgroundSheetChanger()
        {
        }

        /// <summary>
        /// The template file name is handed as is to every ReplaceBackgroundEx call; the template
        /// list starts empty and must be filled before matching.
        /// </summary>
        public SEBackgroundSheetChanger(DraftDocument draftDocument, string templateFileName)
        {
            _DftDocument = draftDocument;
            _TemplateFileName = templateFileName;
            _ReplaceCandidates = new Dictionary<string, ReplaceInfo>();
            BackgroundTemplateSheets = new List<SESheetModel>();
        }
        #endregion

        #region Properties
        public List<SESheetModel> BackgroundTemplateSheets { get; set; }

        public SESheetModel.ECompareMode SheetCompareMode { get; set; }

        public string TemplateFile
        {
            get { return _TemplateFileName; }
        }
        #endregion

        #region Public methods

        public void FindReplaceCandidates(SectionSheets backgroundSheets)
        {
            FindReplaceCandidates(backgroundSheets, true);
        }

        /// <summary>
        /// Rebuilds the candidates for each current background sheet: every template equal under
        /// SheetCompareMode is collected, one is chosen if that is unambiguous, and its slot in the
        /// key array takes the sheet's key. With no background sheets it returns after clearing the
        /// map, leaving the key array untouched.
        /// </summary>
        public void FindReplaceCandidates(SectionSheets backgroundSheets, bool addMissing)
        {
            _ReplaceCandidates.Clear();
            if (backgroundSheets.Count == 0)
            {
                return;
            }

            // Fresh array with one null slot per template, so claims from an earlier run are
            // dropped.
            ResetTemplateUsage();
            for (int i = 1; i <= backgroundSheets.Count; i++)
            {
                SESheetModel cSheet = new SESheetModel(backgroundSheets.Item(i));

                ReplaceInfo RInfo = new ReplaceInfo();
                int idx = 0;
                int firstIdx = -1;
                foreach (SESheetModel bgSheet in BackgroundTemplateSheets)
                {
                    if (cSheet.Equals(bgSheet, SheetCompareMode))
                    {
                        RInfo.CandidateSheets.Add(bgSheet);
                        if (firstIdx < 0)
                        {
                            firstIdx = idx;
                        }
                    }
                    idx++;
                }

                // A single candidate is chosen whatever its name, and the slot at firstIdx, where
                // it was found, takes this sheet's key.
                if (RInfo.CandidateSheets.Count == 1)
                {
                    int backgroundIndex = BackgroundTemplateSheets.FindIndex(sm => sm.Name == RInfo.CandidateSheets[0].Name);
                    RInfo.ReplaceBySheet = RInfo.CandidateSheets[0];
                    if (backgroundIndex >= 0)
                    {
                        _KeysOfCurrentSheetsMatchingTemplateSheets[firstIdx] = cSheet.Key;
                    }
                }
                else if (RInfo.CandidateSheets.Count > 1)
                {
                    // Several candidates: only one with exactly the current sheet's name
                    // (case-sensitive) is chosen, claiming the first template slot with that name;
                    // if none has the name, nothing is chosen or claimed and SetReplacementSheet
                    // must decide.
                    foreach (SESheetModel bgSheet in RInfo.CandidateSheets)
                    {
                        if (bgSheet.Name.Equals(cSheet.Name))
                        {
                            RInfo.ReplaceBySheet = bgSheet;
                            int matchingBackgroundIndex = BackgroundTemplateSheets.FindIndex(sm => sm.Name == bgSheet.Name);
                            if (matchingBackgroundIndex >= 0)
                            {
                                _KeysOfCurrentSheetsMatchingTemplateSheets[matchingBackgroundIndex] = cSheet.Key;
                            }

                            // found candidate with same name
                            break;
                        }
                    }
                }

                // Keyed by name, so two current background sheets with the same name make Add
                // throw; sheets with no candidates still get an entry with an empty list.
                _ReplaceCandidates.Add(cSheet.Name, RInfo);
            }
        }

        public List<SESheetModel> GetCandidateSheetModels(string sheetName)
        {
            List<SESheetModel> candidates = new List<SESheetModel>();
            if (_ReplaceCandidates.ContainsKey(sheetName))
            {
                candidates = _ReplaceCandidates[sheetName].CandidateSheets;
            }
            return candidates;
        }

        public void ResetTemplateUsage()
        {
            _KeysOfCurrentSheetsMatchingTemplateSheets = new string[BackgroundTemplateSheets.Count];
        }

        public void SetReplacementSheetName(Sheet sheet, string templateSheetName)
        {
            SetReplacementSheet(sheet.Name, sheet.Key, templateSheetName);
        }

        /// <summary>
        /// Does nothing for an unknown sheet name. The old choice is cleared first, so an unknown
        /// template name leaves no choice; the old template's slot is not released and still counts
        /// as used.
        /// </summary>
        public void SetReplacementSheet(string sheetName, string sheetKey, string templateSheetName)
        {
            if (_ReplaceCandidates.ContainsKey(sheetName))
            {
                // find template sheet
                int templateSheetIndex = BackgroundTemplateSheets.FindIndex(sm => sm.Name == templateSheetName);

                _ReplaceCandidates[sheetName].ReplaceBySheet = null;
                if (templateSheetIndex >= 0)
                {
                    _ReplaceCandidates[sheetName].ReplaceBySheet = BackgroundTemplateSheets[templateSheetIndex];
                    // mark usage of template sheet as done
                    _KeysOfCurrentSheetsMatchingTemplateSheets[templateSheetIndex] = sheetKey;
                }
            }
        }

        public SESheetModel GetReplacementSheet(Sheet sheet)
        {
            return GetReplacementSheet(sheet.Name);
        }

        public SESheetModel GetReplacementSheet(string sheetName)
        {
            SESheetModel replacementSheet = null;
            if (_ReplaceCandidates.ContainsKey(sheetName))
            {
                replacementSheet = _ReplaceCandidates[sheetName].ReplaceBySheet;
            }
            return replacementSheet;
        }

        /// <summary>
        /// The outcome is settled before the swap by comparing the sheet's present setup with the
        /// template under IgnoreSheetName; the template is looked up again by name, so the first
        /// template with that name is used.
        /// </summary>
        public EReplaceResult ReplaceBackground(Sheet backgroundSheet)
        {
            ReplaceInfo RI;

            EReplaceResult repResult = EReplaceResult.BackgroundNotReplaced;
            if (_ReplaceCandidates.TryGetValue(backgroundSheet.Name, out RI) && RI.ReplaceBySheet != null)
            {
                var templateSheet = BackgroundTemplateSheets.FirstOrDefault(s => s.Name == RI.ReplaceBySheet.Name);

                repResult = EReplaceResult.BackgroundReplaced;
                // if the size in the model is different, we will have to update some settings in the dft file
                if (!new SESheetModel(backgroundSheet).Equals(templateSheet, SESheetModel.ECompareMode.IgnoreSheetName))
                {
                    repResult = EReplaceResult.BackgroundSizeChanged;
                }

                // Any exception becomes a result instead of propagating, and then working sheets
                // are left unchanged; only the message text is checked.
                try
                {
                    ReplaceBackground(backgroundSheet, templateSheet);
                }
                catch (Exception ex)
                {
                    if (ex.Message.Contains("TYPE_E_NAMECONFLICT"))
                    {
                        return EReplaceResult.BackgroundRenameFailed;
                    }
                    else
                    {
                        return EReplaceResult.BackgroundNotReplaced;
                    }
                }

                // Example: a background that was A3 wide and becomes an A2 wide template makes
                // every working sheet drawn on it A2 wide as well.
                if (repResult == EReplaceResult.BackgroundSizeChanged)
                {
                    UpdateWorksheets(_DftDocument.Sections.WorkingSection.Sheets, backgroundSheet);
                }
            }
            return repResult;
        }

        /// <summary>
        /// Templates whose slot holds no key, that is, not claimed by any current sheet; empty when
        /// addNewSheets is false or no key array exists yet.
        /// </summary>
        public List<SESheetModel> GetMissingSheetNames(bool addNewSheets)
        {
            List<SESheetModel> missingSheets = new List<SESheetModel>();
            if (!addNewSheets)
            {
                // no new sheets should be added
                return missingSheets;
            }

            for (int idx = 0; idx < BackgroundTemplateSheets.Count; idx++)
            {
                if (_KeysOfCurrentSheetsMatchingTemplateSheets != null && _KeysOfCurrentSheetsMatchingTemplateSheets[idx] == null)
                {
                    missingSheets.Add(BackgroundTemplateSheets[idx]);
                }
            }

            return missingSheets;
        }

        /// <summary>
        /// Adds a background sheet for each unclaimed template in template order, loads the
        /// template into it and records its key; the key array must hold at least one slot and
        /// match the template list in length.
        /// </summary>
        public void AddMissingSheets(bool addNewSheets)
        {
            if (!addNewSheets)
            {
                // no new sheets should be added
                return;
            }

            Sheet bgSheetToInsertBefore = null;
            Sheet bgSheetToInsertAfter = null;

            // check if first sheet has to be added
            if (_KeysOfCurrentSheetsMatchingTemplateSheets[0] == null)
            {
                // first template sheet is missing
                // use first background sheet after missing sheets as bgSheetToInsertBefore
                foreach (var key in _KeysOfCurrentSheetsMatchingTemplateSheets)
                {
                    if (key != null)
                    {
                        bgSheetToInsertBefore = _DftDocument.Sections.BackgroundSection.Sheets.SheetByKey(key); // returns the first, if not null
                        break;
                    }
                }
            }

            // Leading gaps go before the first claimed sheet; a claimed slot clears that anchor,
            // and each later gap goes after the sheet in the previous slot. Example, slots [null,
            // null, k2, null]: templates 0 and 1 are added with k2's sheet as the one to insert
            // before, slot 2 clears it, and template 3 is added after k2's sheet.
            for (int idx = 0; idx < BackgroundTemplateSheets.Count; idx++)
            {
                if (bgSheetToInsertBefore != null && _KeysOfCurrentSheetsMatchingTemplateSheets[idx] != null)
                {
                    // an existing sheet was found -> this is the next bgSheetToInsertBefore
                    bgSheetToInsertBefore = null;
                }
                else if (_KeysOfCurrentSheetsMatchingTemplateSheets[idx] == null)
                {
                    if (bgSheetToInsertBefore == null && idx > 0)
                    {
                        bgSheetToInsertAfter = _DftDocument.Sections.BackgroundSection.Sheets.SheetByKey(_KeysOfCurrentSheetsMatchingTemplateSheets[idx - 1]); ;
                    }

                    Sheet newBgSheet = _DftDocument.Sheets.AddSheet(BackgroundTemplateSheets[idx].Name, SheetSectionTypeConstants.igBackgroundSection, bgSheetToInsertBefore, bgSheetToInsertAfter);
                    // Filled at once so that a following gap is placed after this new sheet,
                    // keeping template order.
                    _KeysOfCurrentSheetsMatchingTemplateSheets[idx] = newBgSheet.Key;
                    ReplaceBackground(newBgSheet, BackgroundTemplateSheets[idx]);
                }
            }
        }
        #endregion

        #region Private methods and fields
        private void UpdateWorksheets(SectionSheets sheets, Sheet background)
        {
            foreach (Sheet sheet in sheets)
            {
                if (sheet.SectionType == SheetSectionTypeConstants.igWorkingSection && sheet.Background.Name == background.Name)
                {
                    sheet.SheetSetup.SheetSizeOption = background.SheetSetup.SheetSizeOption;
                    if (sheet.SheetSetup.SheetSizeOption == PaperSizeConstants.igCustomSheetSize)
                    {
                        sheet.SheetSetup.SheetWidth = background.SheetSetup.SheetWidth;
                        sheet.SheetSetup.SheetHeight = background.SheetSetup.SheetHeight;
                    }
                }
            }
        }

        /// <summary>
        /// Loads the template contents first, then renames the sheet to the template name and sets
        /// its size option, writing width and height only for a custom size. Null arguments make it
        /// a no-op; COM exceptions reach the caller.
        /// </summary>
        private void ReplaceBackground(Sheet backgroundSheet, SESheetModel templateSheet)
        {
            if (backgroundSheet == null || templateSheet == null)
            {
                return;
            }
            backgroundSheet.ReplaceBackgroundEx(_TemplateFileName, templateSheet.Name, true);
            backgroundSheet.Name = templateSheet.Name;
            backgroundSheet.SheetSetup.SheetSizeOption = templateSheet.PaperSize;
            if (templateSheet.PaperSize == PaperSizeConstants.igCustomSheetSize)
            {
                backgroundSheet.SheetSetup.SheetWidth = templateSheet.Width;
                backgroundSheet.SheetSetup.SheetHeight = templateSheet.Height;
            }
        }

        private Dictionary<string, ReplaceInfo> _ReplaceCandidates;
        private DraftDocument _DftDocument;
        private string _TemplateFileName;
        /// <summary>
        /// Slot i holds the Key of the current or newly added sheet that uses template i, or null
        /// while template i is unused.
        /// </summary>
        private string[] _KeysOfCurrentSheetsMatchingTemplateSheets;
        #endregion
    }

    class ReplaceInfo
    {
        public ReplaceInfo()
        {
            ReplaceBySheet = null;
        }

        public List<SESheetModel> CandidateSheets { get { return _CandidateSheets; } }
        public SESheetModel ReplaceBySheet { get; set; }

        private List<SESheetModel> _CandidateSheets = new List<SESheetModel>();
    }
}

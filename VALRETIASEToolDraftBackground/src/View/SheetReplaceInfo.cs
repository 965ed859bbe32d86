using System.Collections.Generic;
using System.Linq;
using VALRETIA.SolidEdge.Model.SESheets1;
using SolidEdgeDraft_VALRETIA;

namespace VALRETIA.SETool.DraftBackground.View
{
    /// <summary>
    /// One row of the background sheet list: a current background sheet with its template
    /// candidates, or (empty current name) a template sheet that will be added.
    /// </summary>
    internal class SheetReplaceInfo : IReplaceInfo
    {
        /// <summary>
        /// A sheet without a choice: isNew gives a template-only sheet (added on OK), otherwise a
        /// current sheet that has no replacement.
        /// </summary>
        public SheetReplaceInfo(SESheetModel sheet, bool isUsed, bool isNew)
        {
            Replacements = new List<string>();
            ReplacementDescriptions = new List<string>();
            CurrentName = "";
            CurrentKey = "";
            CurrentDescription = "";
            ReplaceName = "";
            ReplaceDescription = "";
            IsCurrentUsed = isUsed;
            if (isNew)
            {
                ReplaceName = sheet.Name;
                ReplaceDescription = Describe(sheet);
                Replacements.Add(ReplaceName);
                ReplacementDescriptions.Add(ReplaceDescription);
                Enabled = true;
            }
            else
            {
                CurrentName = sheet.Name;
                CurrentKey = sheet.Key;
                CurrentDescription = Describe(sheet);
                Enabled = false;
            }
        }

        /// <summary>
        /// A current sheet with its candidates; chosen is the template sheet that replaces it
        /// (null: none yet).
        /// </summary>
        public SheetReplaceInfo(SESheetModel current, List<SESheetModel> candidates, bool isUsed, SESheetModel chosen)
        {
            CurrentName = current.Name;
            CurrentKey = current.Key;
            CurrentDescription = Describe(current);
            IsCurrentUsed = isUsed;
            Replacements = candidates.Select(c => c.Name).ToList();
            ReplacementDescriptions = candidates.Select(c => Describe(c)).ToList();
            ReplaceName = (chosen == null) ? "" : chosen.Name;
            ReplaceDescription = (chosen == null) ? "" : Describe(chosen);
            Enabled = (chosen != null);
        }

        public bool Enabled { get; set; }
        public string CurrentName { get; private set; }
        public string CurrentKey { get; private set; }
        public string CurrentDescription { get; private set; }
        public bool IsCurrentUsed { get; private set; }
        public List<string> Replacements { get; private set; }

        /// <summary>Descriptions of the Replacements, same order.</summary>
        public List<string> ReplacementDescriptions { get; private set; }
        public string ReplaceName { get; set; }
        public string ReplaceDescription { get; set; }

        /// <summary>
        /// Size text of a sheet, e.g. "A3 Wide (420 x 297 mm)"; "" for the blank choice.
        /// </summary>
        internal static string Describe(SESheetModel sheet)
        {
            if (sheet == null || sheet.Name == "")
                return "";
            string size = sheet.PaperSize.ToString();
            if (size.StartsWith("ig"))
                size = size.Substring(2);
            return string.Format("{0} ({1:0.#} x {2:0.#} mm)", size, sheet.Width * 1000, sheet.Height * 1000);
        }
    }
}

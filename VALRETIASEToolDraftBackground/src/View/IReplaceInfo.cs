/*
 * Describes one background sheet row: the current sheet, whether a working sheet uses it, its
 * selectable replacements and the chosen replacement.
 */
using System.Collections.Generic;

namespace VALRETIA.SETool.DraftBackground.View
{
    interface IReplaceInfo
    {
        bool Enabled { get; set; }

        string CurrentName { get; }
        string CurrentKey {get; }
        string CurrentDescription { get; }
        bool IsCurrentUsed { get; }
        List<string> Replacements { get; }

        string ReplaceName { get; set; }
        string ReplaceDescription { get; }
    }
}

/*
 * Adapts the two non-generic COM sheet collections to LINQ. Each EnumerateSheets is a lazy
 * iterator that casts every item to Sheet as it is reached; SheetByKey scans in collection order
 * and returns the first sheet whose Key equals the given key, or null when none does.
 */
namespace VALRETIA.SolidEdge.Model.Extensions
{
    using System.Collections.Generic;
    using System.Linq;
    using SolidEdgeDraft_VALRETIA;

    static public class SheetExtensions
    {
        static public IEnumerable<Sheet> EnumerateSheets(this Sheets sheets)
        {
            foreach (Sheet sheet in sheets)
            {
                yield return sheet;
            }
        }

        static public Sheet SheetByKey(this Sheets sheets, string key)
        {
            return EnumerateSheets(sheets).FirstOrDefault(s => s.Key == key);
        }

        static public IEnumerable<Sheet> EnumerateSheets(this SectionSheets sheets)
        {
            foreach (Sheet sheet in sheets)
            {
                yield return sheet;
            }
        }

        static public Sheet SheetByKey(this SectionSheets sectSheets, string key)
        {
            return EnumerateSheets(sectSheets).FirstOrDefault(s => s.Key == key);
        }

    }
}

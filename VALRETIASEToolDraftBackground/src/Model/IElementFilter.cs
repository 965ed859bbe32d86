/*
 * Declares picking elements from a collection for a named sheet.
 */
using System.Collections.Generic;

namespace VALRETIA.SETool.DraftBackground.Model
{

    interface IElementFilter
    {
        List<object> FilterElements(object ElementCollection, string sheetName);
    }

}

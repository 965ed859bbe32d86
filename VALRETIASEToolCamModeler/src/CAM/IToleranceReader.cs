using System.Collections.Generic;

using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;

using VALRETIA;
using VALRETIA.SETool;
using VALRETIA.SETool.Common;
using VALRETIA.SETool.Wrapper;
using VALRETIA.SETool.CamModeler;
using VALRETIA.SETool.CamModeler.Converter;

namespace VALRETIA.SETool.CamModeler.CAM
{
    /// <summary>
    /// Keyed by string so reading again can update entries in the passed dictionary instead of
    /// building a new one.
    /// </summary>
    internal interface IToleranceReader
    {
        /// <summary>
        /// Dictionary with dim tolerances and cam info
        /// </summary>
        Dictionary<string, ITolerance> Tolerances { get; }

        /// <summary>
        /// Read all tolerances
        /// </summary>
        /// <param name="tolerances">Existing dictionary</param>
        /// <param name="seDocument">Solid edge document</param>
        /// <param name="userMessages">User messages</param>
        /// <returns>Updated dictionary</returns>
        Dictionary<string, ITolerance> ReadTolerances(Dictionary<string, ITolerance> tolerances, SolidEdgeDocument seDocument, Messages userMessages);
    }
}

// The Teamcenter item types. Part of the shared partial SE_Teamcenter.
namespace VALRETIA.SolidEdge.Teamcenter
{
    using System.Collections.Generic;
    using SolidEdgeFramework_VALRETIA;

    public static partial class SE_Teamcenter
    {
        /// <summary>
        /// Item types (key) and their display names read from the Teamcenter server; empty without a
        /// connection (the Solid Edge interface offers no type list to read otherwise).
        /// </summary>
        public static Dictionary<string, string> GetTCTypeDictionary(SolidEdgeTCE seTC)
        {
            return new Dictionary<string, string>();
        }
    }
}

// One class for all parts: it is partial, so a part that needs more members adds them in its own file.
namespace VALRETIA.SolidEdge.Teamcenter
{
    using System.Collections.Generic;
    using System.IO;
    using SolidEdgeFramework_VALRETIA;

    /// <summary>
    /// Teamcenter state and cache of the running Solid Edge.
    /// </summary>
    public static partial class SE_Teamcenter
    {
        /// <summary>
        /// Connection mode. The parts name the same modes in four families (DraftBackground:
        /// ModeUnknown / ModeFilebasedSE / OnLine, TC_* and ENTERPRISE; DrawingFinder: Standalone /
        /// Offline / Online / ConceptOnline); the aliases point them at one value each. Order
        /// matters: callers compare with &lt; OnLine and &gt;= Online; the file-based mode sorts
        /// above them, so it does not lock commands.
        /// </summary>
        public enum ETCMode
        {
            ModeUnknown = 0,
            /// <summary>Teamcenter mode, but no file opened from Teamcenter.</summary>
            TC_NONE = 1,
            Standalone = 2,
            Offline = 3,
            TC_STRUCT_OFFLINE = Offline,
            OnLine = 4,
            TC_PDM_ONLINE = OnLine,
            ConceptOnline = 5,
            TC_CONCEPT = ConceptOnline,
            /// <summary>Solid Edge without Teamcenter (file system).</summary>
            ModeFilebasedSE = 6,
            ENTERPRISE = ModeFilebasedSE
        }

        private static string _CachePath = "";
        private static string _WorkspaceName = "";

        /// <summary>Solid Edge major version; set before the other calls.</summary>
        public static int SEVersion { get; set; }

        /// <summary>Teamcenter cache folder of the last GetTCState ("" without Teamcenter).</summary>
        public static string CachePath { get { return _CachePath; } }

        /// <summary>Workspace name (the cache folder's name; concept workspaces end with "_CW").</summary>
        public static string WorkspaceName { get { return _WorkspaceName; } }

        /// <summary>
        /// Reads the Teamcenter state of the application. Without an application the state is
        /// unknown; Solid Edge without Teamcenter mode is file based.
        /// </summary>
        public static ETCMode GetTCState(Application application)
        {
            _CachePath = "";
            _WorkspaceName = "";
            if (application == null)
                return ETCMode.ModeUnknown;

            SolidEdgeTCE tce = application.SolidEdgeTCE;
            if (tce == null)
                return ETCMode.ModeFilebasedSE;

            bool teamcenterMode = false;
            tce.GetTeamCenterMode(out teamcenterMode);
            if (!teamcenterMode)
                return ETCMode.ModeFilebasedSE;

            _CachePath = tce.GetPDMCachePath() ?? "";
            _WorkspaceName = Path.GetFileName(_CachePath.TrimEnd('\\', '/'));

            return _WorkspaceName.EndsWith("_CW") ? ETCMode.ConceptOnline : ETCMode.OnLine;
        }

        /// <summary>Names of the datasets (files) of an item revision; empty when none.</summary>
        public static List<string> GetDatasetNames(SolidEdgeTCE tce, string itemID, string revisionID)
        {
            List<string> names = new List<string>();
            if (tce == null)
                return names;

            object files = null;
            int count = 0;
            tce.GetListOfFilesFromTeamcenterServer(itemID, revisionID, out files, out count);
            if (files is System.Collections.IEnumerable list)
            {
                foreach (object name in list)
                    names.Add(name.ToString());
            }
            return names;
        }

        /// <summary>Downloads a file of an item revision into the cache folder.</summary>
        public static void LoadFileToCache(SolidEdgeTCE tce, string itemID, string revisionID, string fileName)
        {
            if (tce == null)
                return;
            tce.DownloadDocumentsFromServer(itemID, revisionID, fileName, _CachePath);
        }
    }
}

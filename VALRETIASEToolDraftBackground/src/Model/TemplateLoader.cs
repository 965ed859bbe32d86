using System;
using System.IO;
using SolidEdgeFramework_VALRETIA;
using VALRETIA.SolidEdge.Teamcenter;
using log4net;
using VALRETIA.Framework.Text;

namespace VALRETIA.SETool.DraftBackground.Model
{
    /// <summary>
    /// Interface to load a template file
    /// </summary>
    interface ITemplateLoader
    {
        /// <summary>
        /// Get the template file name
        /// </summary>
        string TemplateFileName { get; }

        /// <summary>
        /// Mode of template file
        /// </summary>
        string ManagedMode { get; }

        /// <summary>
        /// Error message
        /// </summary>
        string ErrorMessage { get; }
        
        /// <summary>
        /// Find template location
        /// </summary>
        /// <returns>true if template file is found</returns>
        bool FindTemplate();
    }



    /// <summary>
    /// Loads the template from a plain path on disk; the path is only checked for existence, never
    /// opened here.
    /// </summary>
    internal class TemplateLoaderFileSystem : ITemplateLoader
    {
        #region members

        /// <summary>
        /// Template file path
        /// </summary>
        private string _TemplateFilePath;

        private string _ErrorMessage = "";

        private VALRETIA.Framework.Text.NLS _NLS;

        #endregion

        #region constructors

        /// <summary>
        /// Hidden so a loader always has a path and an NLS instance to build messages with.
        /// </summary>
        private TemplateLoaderFileSystem() { }

        /// <summary>
        /// Template loader for file system
        /// </summary>
        /// <param name="templateFilePath">Template file path or null</param>
        /// <param name="toolNLS">NLS class to get NLS strings</param>
        public TemplateLoaderFileSystem(string templateFilePath, NLS toolNLS)
        {
            _TemplateFilePath = templateFilePath;
            _NLS = toolNLS;
        }

        #endregion

        #region properties

        public string ErrorMessage { get { return _ErrorMessage; } }

        public string TemplateFileName { get { return _TemplateFilePath; }}

        public string ManagedMode { get { return _NLS.NLTranslate("TC", "NoTeamcenter"); } }

        #endregion

        public bool FindTemplate()
        {
            // File.Exists returns false for a null or empty path, so a null template path ends
            // here with the not found message rather than throwing.
            if (File.Exists(_TemplateFilePath) == false)
            {
                _ErrorMessage = _NLS.NLTranslate("MessageText", "TemplateNotFound", _TemplateFilePath);
                return false;
            }

            return true;
        }

    }

    /// <summary>
    /// Loads the template through Teamcenter, either by downloading it into the cache or by taking
    /// an existing cached copy, depending on the mode.
    /// </summary>
    internal class TemplateLoaderTeamcenter : ITemplateLoader
    {
        #region memebers

        /// <summary>
        /// Mode of Teamcenter
        /// </summary>
        private SE_Teamcenter.ETCMode _TCMode;

        /// <summary>
        /// Teamcenter interface
        /// </summary>
        private SolidEdgeFramework_VALRETIA.SolidEdgeTCE _SETeamcenter;

        /// <summary>
        /// Solid Edge version
        /// </summary>
        private int _SEVersion;

        /// <summary>
        /// Cache path of Teamcenter
        /// </summary>
        private string _CachePath;

        /// <summary>
        /// Workspace name of Teamcenter
        /// </summary>
        private string _WorkspaceName;

        /// <summary>
        /// Item ID
        /// </summary>
        private string _ItemID;
        
        /// <summary>
        /// Revision ID
        /// </summary>
        private string _RevisionID;

        /// <summary>
        /// Template file name in TC
        /// </summary>
        private string _FileName;

        /// <summary>
        /// Path from toolname.txt
        /// </summary>
        private string _ToolNls;

        private NLS _NLS;

        #endregion

        #region constructors

        private TemplateLoaderTeamcenter() { }

        /// <summary>
        /// Teamcenter template loader
        /// </summary>
        /// <param name="seApplication">Solid Edge application</param>
        /// <param name="seVersion">Solid Edge version</param>
        /// <param name="tcMode">Teamcenter mode</param>
        /// <param name="tcFileKey">ItemID;RevID;FileName</param>
        /// <param name="toolNls">NLS class to get NLS strings</param>
        public TemplateLoaderTeamcenter(SolidEdgeFramework_VALRETIA.Application seApplication, int seVersion, SE_Teamcenter.ETCMode tcMode, string tcFileKey, NLS toolNls)
        {
            // Both strings start empty so callers can test for "" instead of null after a failed
            // lookup.
            TemplateFileName = "";
            ErrorMessage = "";
            _NLS = toolNls;
            _TCMode = tcMode;
            _SETeamcenter = seApplication.SolidEdgeTCE;
            _CachePath = SE_Teamcenter.CachePath;
            _WorkspaceName = SE_Teamcenter.WorkspaceName;
            _SEVersion = seVersion;
            _ItemID = "";
            _RevisionID = "";
            _FileName = "";

            // The key is "ItemID;RevID;FileName"; with fewer than three parts all three fields
            // stay empty and the later lookup fails with a message. Parts after the third are
            // ignored, so "A1;B;x.dft;extra" still gives item "A1", revision "B", file "x.dft".
            string[] strarray = tcFileKey.Split(';');

            if (strarray.Length >= 3)
            {
                _ItemID = strarray[0];
                _RevisionID = strarray[1];
                _FileName = strarray[2];
            }
        }

        #endregion

        #region properties

        public string ErrorMessage { get; private set; }

        public string TemplateFileName { get; private set; }

        /// <summary>
        /// Get info string about team center mode
        /// </summary>
        public string ManagedMode
        {
            get {
                string workspaceName = this._WorkspaceName;
                bool bIsConceptView = false;
                // A workspace name containing "_CW" counts as a concept view and loses its last
                // three characters for display, for example "Plant_CW" becomes "Plant". The trim
                // assumes the marker sits at the end of the name.
                if (this._WorkspaceName.Contains("_CW"))
                {
                    workspaceName = this._WorkspaceName.Substring(0, this._WorkspaceName.Length - 3);
                    bIsConceptView = true;
                }

                switch (this._TCMode)
                {
                    case SE_Teamcenter.ETCMode.TC_PDM_ONLINE:
                    case SE_Teamcenter.ETCMode.TC_CONCEPT:
                        // The enum name itself is the NLS key, so renaming these enum members
                        // needs matching NLS entries.
                        return _NLS.NLTranslate("TC", this._TCMode.ToString(), workspaceName);

                    case SE_Teamcenter.ETCMode.TC_STRUCT_OFFLINE:
                        if (bIsConceptView)
                            return _NLS.NLTranslate("TC", "TeamcenterOfflineConcept", workspaceName);
                        else
                            return _NLS.NLTranslate("TC", "TeamcenterOffline", workspaceName);

                    case SE_Teamcenter.ETCMode.TC_NONE:
                        return _NLS.NLTranslate("TC", this._TCMode.ToString());
                }

                // Any mode not listed shows an empty string.
                return "";
            }
        }

        #endregion

        #region methods

        public bool FindTemplate()
        {
            bool retcode = false;
            TemplateFileName = "";

            // The static version must be set before any SE_Teamcenter call, because those calls
            // read it.
            SE_Teamcenter.SEVersion = _SEVersion; // set Solid Edge version for TC access

            switch (_TCMode)
            {
                // template file from TC
                case SE_Teamcenter.ETCMode.TC_CONCEPT:
                case SE_Teamcenter.ETCMode.TC_PDM_ONLINE:
                    TemplateFileName = GetTemplateFromTeamcenter(_SETeamcenter, _SEVersion, _ItemID, _RevisionID, _FileName);
                    if (TemplateFileName != "")
                        retcode = true;
                    break;


                case SE_Teamcenter.ETCMode.TC_STRUCT_OFFLINE:
                    TemplateFileName = GetTemplateFromCache(_SETeamcenter, _FileName);
                    // An empty path means failure; the error message was already set by the
                    // helper.
                    retcode = (TemplateFileName != "");
                    break;

                case SE_Teamcenter.ETCMode.TC_NONE:
                    // This message is fixed English text, unlike the translated messages of the
                    // other branches.
                    ErrorMessage = "No file opened from Teamcenter";
                    break;

            }
            return retcode;
        }

        /// <summary>
        /// Get filename of template from Teamcenter to load into the Solid Edge cache path
        /// </summary>
        /// <param name="seTC">The Solid Edge Teamcenter interface</param>
        /// <param name="seVersion">Solid Edge version</param>
        /// <param name="itemID">item id</param>
        /// <param name="revID">revision id</param>
        /// <param name="fileName">Template file name</param>
        /// <returns>the file path</returns>
        private string GetTemplateFromTeamcenter(SolidEdgeFramework_VALRETIA.SolidEdgeTCE seTC, int seVersion, string itemID, string revID, string fileName)
        {
            string templatePath = "";

            SE_Teamcenter.SEVersion = seVersion; // set Solid Edge version for TC access

            string cachePath = SE_Teamcenter.CachePath;

            // The dataset names of this revision are listed before any download so a wrong key is
            // reported without touching the cache.
            var names = SE_Teamcenter.GetDatasetNames(seTC, itemID, revID);

            if (names.Count == 0)
            {
                ErrorMessage = _NLS.NLTranslate("MessageText", "TCTemplateElementNotFound", _ItemID + "/" + revID, _TCMode.ToString());
                return templatePath;
            }

            // Every dataset name of the revision is compared with the template file name.
            bool found = false;
            for (int i = 0; i < names.Count; i++)
            {
                if (names[i].CompareTo(fileName) == 0)
                    found = true;
            }

            if (!found)
            {
                ErrorMessage = _NLS.NLTranslate("MessageText", "TCTemplateFileNotFound", _ItemID + "/" + revID, _FileName, _TCMode.ToString());
                return templatePath;
            }

            // The file is downloaded into the cache, and the returned path is built from the cache
            // folder and the file name rather than taken from the call.
            SE_Teamcenter.LoadFileToCache(seTC, itemID, revID, fileName);

            templatePath = Path.Combine(cachePath, fileName);
            return templatePath;
        }

        /// <summary>
        /// Get filename of template from Teamcenter cache
        /// </summary>
        /// <param name="seTC">The Solid Edge Teamcenter interface</param>
        /// <param name="fileName">Template file name</param>
        /// <returns>the file path</returns>
        private string GetTemplateFromCache(SolidEdgeFramework_VALRETIA.SolidEdgeTCE seTC, string fileName)
        {
            string templatePath = "";
            // Offline mode never downloads, so the file must already be in the cache from an
            // earlier session.
            templatePath = Path.Combine(SE_Teamcenter.CachePath, fileName);
            if (File.Exists(templatePath) == false)
            {
                ErrorMessage = _NLS.NLTranslate("MessageText", "TCTemplateFileNotFoundInCache", templatePath, _TCMode.ToString());
                templatePath = "";
            }

            return templatePath;
        }

        #endregion

    }
}

namespace VALRETIA.SETool.DraftBackground
{
    using System.IO;
    using System.Reflection;
    using System.Resources;
    using VALRETIA.ToolsBase ;
    using global::VALRETIATool.VALRETIAToolInterfaces2;

    /// <summary>
    /// ToolInfo Klasse für 4VALRETIA-Schnittstelle
    /// </summary>
    public class VALRETIAToolInfo : IPBUToolInfo
    {
        #region GetLanguage(), SetLanguage(), GetToolX() und weitere
        /// <summary>
        /// Get the culture name off the loaded string ini
        /// </summary>
        /// <returns>the culture name</returns>
        public string GetLanguage()
        {
            // The language handler is created lazily, loading the default language on first call
            // when SetLanguage was not called before.
            if (_NLS == null)
            {
                _NLS = new VALRETIA.Framework.Text.NLS();
                _culture = SetMyLanguage(ToolBase.MY_TOOL_DEFAULT_LANGUAGE);
            }

            return _culture;
        }

        /// <summary>
        /// Set the language environment for the language culture
        /// </summary>
        /// <param name="Language">the culture name</param>
        public void SetLanguage(string Language)
        {
            if (_NLS == null)
            {
                _NLS = new VALRETIA.Framework.Text.NLS();
            }

            // Always reloads, even when the culture has not changed.
            _culture = SetMyLanguage(Language);
        }

        public string GetToolShortName()
        {
            return ToolBase.MY_SHORT_NAME;
        }

        /// <summary>
        /// Wird aus der IPBUToolInfo gerufen
        /// </summary>
        /// <returns></returns>
        public string GetToolName()
        {
            return _ToolName;
        }

        /// <summary>
        /// will be called from IPBUToolInfo
        /// </summary>
        /// <returns></returns>
        public string GetToolDescription()
        {
            return _ToolDescription;
        }

        public int GetToolIndex()
        {
            return ToolBase.MY_TOOL_INDEX;
        }

        public string GetToolKey()
        {
            return ToolBase.MY_TOOL_UID;
        }

        public int GetToolSEVersion()
        {
            return ToolBase.MY_SE_VERSION;
        }

        /// <summary>
        /// set the language environment  for the requested language culture
        /// </summary>
        /// <param name="Culture">the string value of the culture</param>
        /// <returns>the language values for this tool</returns>
        private string SetMyLanguage(string Culture)
        {
            int RC = 0;                 // RC aus NLS-Funktion

            string RetCulture = "";

            // The path is cleared before AppName is set, presumably so the handler does not load
            // with an outdated path.
            _NLS.LangFilePath = "";
            _NLS.AppName = ToolBase.MY_SHORT_NAME;       // Anwendungsname für LangINI

            // Language files are found relative to the folder of this assembly's module.
            string MyAssemblyFilePath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetModules()[0].FullyQualifiedName);

            _NLS.LangFilePath = ToolBaseFunctions.GetLanguageSource(MyAssemblyFilePath);         // Pfad zu den LangINI-File
            _NLS.Language = Culture;            // Name der Sprache

            // get actually language used
            RetCulture = _NLS.Language;

            if (_NLS.LastError != "")
            {
                System.Windows.Forms.MessageBox.Show("Language file error: " + _NLS.LastError, ToolBase.MY_NAME,
                    System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
                // Falls back to the default language once; an empty return value means neither
                // language could be loaded.
                if (Culture != ToolBase.MY_TOOL_DEFAULT_LANGUAGE)          // not the default language?
                {
                    // try default language
                    _NLS.Language = ToolBase.MY_TOOL_DEFAULT_LANGUAGE;
                    if (_NLS.LastError != "")
                    {
                        System.Windows.Forms.MessageBox.Show("Language file error: " + _NLS.LastError, ToolBase.MY_NAME,
                            System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
                        RetCulture = "";
                    }
                    else
                        RetCulture = ToolBase.MY_TOOL_DEFAULT_LANGUAGE;
                }
            }

            // Language for ToolsInfo
            _ToolName = _NLS.GetNLString("VALRETIATool.ToolName", ref RC);
            // Any positive RC keeps the built-in English name, so a missing key does not leave the
            // name empty.
            if (RC > 0)
                _ToolName = ToolBase.MY_NAME;

            _ToolDescription = _NLS.GetNLString("VALRETIATool.ToolDesc", ref RC);
            // RC from the name lookup is passed in again here; this relies on GetNLString
            // resetting it.
            if (RC > 0)
                _ToolDescription = ToolBase.MY_DESC;

            return RetCulture;
        }


        /// <summary>
        /// check the nls for errors during reading
        /// </summary>
        /// <param name="RC">error code</param>
        /// <param name="Tip">the item that is not found</param>
        /// <param name="FoundError">flag that an error occured</param>
        private void ShowLangFileError(int RC, string Tip, ref bool FoundError)
        {
            string Msg = "";

            if (RC != 0)                // no error
            {
                if (RC == 1)            // key not found
                    Msg = "Key: " + Tip + " not found";
                else if (RC == 2)       // substitute error
                    Msg = "Substitute error: " + Tip;
                else if (RC == 3)       // value error
                    Msg = "Value error: " + Tip;

                System.Windows.Forms.MessageBox.Show(Msg, ToolBase.MY_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
                FoundError = true;
            }
        }
        #endregion

        #region Members
        /// <summary>
        /// the language handler of the tool
        /// </summary>
        private VALRETIA.Framework.Text.NLS _NLS;

        /// <summary>
        /// the culture name of the loaded language
        /// </summary>
        private string _culture;

        /// <summary>
        /// Tool description for API 
        /// will be loaded from the language file
        /// </summary>
        private string _ToolDescription = ToolBase.MY_DESC;

        /// <summary>
        /// Tool name for API 
        /// will be loaded from the language file
        /// </summary>
        private static string _ToolName = ToolBase.MY_NAME;
        #endregion

   

    }
}

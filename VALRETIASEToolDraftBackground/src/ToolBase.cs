namespace VALRETIA.SETool.DraftBackground
{
    using System;
    using System.Collections.Generic;
    using VALRETIA.ToolsBase;

    internal static class ToolBase
    {
        /// <summary>
        /// Both version constants are 226, so the supported range is exactly one version.
        /// </summary>
        public const int MY_SE_VERSION = 226;                   // SE-Version (225 --> SE2022)
        public const int MY_SE_MAX_VERSION = 226;               // maximal SE-Version (225 --> max SE2022)
        public const int MY_TOOL_INDEX = 14;                    // Nummer des Tool
        /// <summary>
        /// The short name also names the INI section and the registry key, so it must stay within 8
        /// characters.
        /// </summary>
        public const string MY_SHORT_NAME = "DftBg";            // Tool-Kürzel (max. 8 Zeichen) auch für INI und RegKey
        public const string MY_NAME = "Draft Background Updater";                 // Tool-Name
        public const string MY_DESC = "Update background sheets, file properties, sheet texts";      // Beschreibung 
        /// <summary>
        /// This UID keys the tool's registry entry and must differ from every other tool's UID.
        /// </summary>
        public const string MY_TOOL_UID = "{EB4978FC-FB15-4158-B3D6-B84742F9F16D}";     // UID des Tools für RegKey (muss eindeutig sein !! auch zu anderen Tools)
        public const string MY_HELP_FILE = @"";                 // Help-File
        internal const string GLOBAL_PREF_CLASS_CAT = "VALRETIAToolGlobalPreferences";
        public const string MY_TOOL_DEFAULT_LANGUAGE = "en-US"; // default language culture
        public const bool MY_TOOL_NEEDS_GLOBAL_PREFS = true;    // The tool needs shared preferences
        /// <summary>
        /// static readonly rather than const, so the checks on it in ToolCommands are not folded
        /// away at compile time.
        /// </summary>
        public static readonly bool MY_TOOL_HAS_COMMANDS = true;                            // has commands

        /// <summary>
        /// Renaming this attribute set would lose the session data stored in existing drafts under
        /// the old name.
        /// </summary>
        public const string ATTR_SET_NAME = "PBUTBTInfo";       // last und current session of update draft toolbox


        public const int FORM_DEF_X = 10;
        public const int FORM_DEF_Y = 120;
        public const int FORM_MIN_WIDTH = 400;
        public const int FORM_MIN_HEIGHT = 300;

        #region ECommandId
        /// <summary>
        /// number of commands
        /// </summary>
        public enum ECommandId
        {
            /// <summary>
            /// Values are used as list indexes in ToolCommands, so they must stay 0-based and
            /// consecutive.
            /// </summary>
            BackgroundSheets = 0,           // 0
        }
        #endregion
    }

    #region DraftFileNameEditor
    public class DraftFileNameEditor : System.Windows.Forms.Design.FileNameEditor
    {
        protected override void InitializeDialog(System.Windows.Forms.OpenFileDialog openFileDialog)
        {
            base.InitializeDialog(openFileDialog);
            // Replaces the filter set by the base, so the dialog only offers .dft files.
            openFileDialog.Filter = "SolidEdge Draft|*.dft";
        }
    }
    #endregion

    #region StringCollectionEditor
    public class StringCollectionEditor : System.ComponentModel.Design.CollectionEditor
    {
        public StringCollectionEditor()
            : base(typeof(List<string>))
        {
                
        }

        protected override object CreateInstance(Type itemType)
        {
            // New items in the collection editor start as empty strings, because string has no
            // parameterless constructor.
            return string.Empty;
        }
    }
    #endregion

    class MyPostActionInfo : VALRETIA.ToolsBase.PostActionInfo
    {
        public string TestProp { get; set; }

        /// <summary>
        /// Clear all PostActions from the list
        /// </summary>
        public override void ClearActions()
        {
            base.ClearActions();
        }

        /// <summary>
        /// Overload to check the internal quality flags
        /// </summary>
        /// <param name="LastCommandID"></param>
        /// <returns></returns>
        public override bool IsPostActionsNeeded(int LastCommandID)
        {
            // Post actions run only when the base asks for them and DoPostAction is also set.
            return base.IsPostActionsNeeded(LastCommandID) && DoPostAction;
        }

        public override string ToString()
        {
            return base.ToString() + " from Tool implementation.";
        }
    }
}

namespace VALRETIA.SETool.CamModeler
{
    /// <summary>
    /// Base layer that has most common tool information
    /// </summary>
    internal static class ToolBase
    {
        /// <summary>
        /// Lowest release the tool targets; kept equal to the maximum below, so only one release is
        /// in range.
        /// </summary>
        public const int MY_SE_VERSION      = 226;                                      // Base for SE release training. (Parameter info)
        public const int MY_SE_MAX_VERSION  = 226;                                      // Current SE maximum version training. (Parameter info)

        /// <summary>
        /// Index that identifies this tool among the others that share the parameter info.
        /// </summary>
        public const int MY_TOOL_INDEX      = 5;                                        // Tool index (Parameter info)
        public const string MY_SHORT_NAME   = "CamMod";                                 // Short tool name (Parameter info)
        public const string MY_NAME         = "CAM Modeler";                            // Name of the tool (Parameter info)
        public const string MY_DESC         = "Build minimum/maximum/centered 3D model from dimension tolerances";             // Description of the tool (Parameter info)
        /// <summary>
        /// Must match the installer's MsiGuid, since files installed to other places are located
        /// through it.
        /// </summary>
        public const string MY_TOOL_UID     = "{B3CA5138-A622-492d-B9E8-E15FEBFE5B96}"; // MsiGuid from the installer, used when tool installs files to other places (Parameter info)

        /// <summary>
        /// These category names are shared across tools, so changing them separates this tool from
        /// the common preference store.
        /// </summary>
        internal const string GLOBAL_PREF_CLASS_CAT         = "VALRETIAToolGlobalPreferences";        // Global preferences category name.
        internal const string GLOBAL_PREF_CLASS_HIDDEN_CAT  = "VALRETIAToolGlobalHiddenPreferences";  // Global hidden preferences category name.

        public const string MY_TOOL_DEFAULT_LANGUAGE        = "en-US";                  // Default language used

        /// <summary>
        /// False means the tool starts without the global preferences.
        /// </summary>
        public const bool MY_TOOL_NEEDS_GLOBAL_PREFS        = false;                    

        /// <summary>
        /// Attribute set name written to elements to track cam relevant dims; renaming it leaves
        /// earlier marked documents unrecognised.
        /// </summary>
        public const string ATTR_SET_NAME                   = "PBUCAMAction";

        public const bool MY_TOOL_HAS_COMMANDS              = true;                     // Determines whether the buttons that this tool exposes are singleton ("Activator only") or groups ((Ribbon or menu only"))

        /// <summary>
        /// Default position of the tool form.
        /// </summary>
        public const int FORM_DEF_X                         = 10;
        public const int FORM_DEF_Y                         = 120;
                
        /// <summary>
        /// Command used by tool
        /// </summary>
        public enum ECommandId
        {
            /// <summary>
            /// Zero is the only command this tool exposes.
            /// </summary>
            CamMod          = 0,
        }
    }
}

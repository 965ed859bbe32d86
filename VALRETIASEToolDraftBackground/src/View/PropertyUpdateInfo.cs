using System.Collections.Generic;
using VALRETIA.SETool.DraftBackground.Model;
using SolidEdgeFramework;

namespace VALRETIA.SETool.DraftBackground.View
{
    /// <summary>
    /// records the old and the new replacement value for document properties
    /// </summary>
    internal class PropertyUpdateInfo : IReplaceInfo
    { 
        /// <summary>
        /// Gives every field a non-null default; only reachable from inside the class.
        /// </summary>
        private PropertyUpdateInfo() 
        {
            Enabled = true;
            CurrentName = string.Empty;
            CurrentDescription = string.Empty;
            CurrentKey = string.Empty;
            IsCurrentUsed = false;
            Replacements = new List<string>();

            ReplaceName = string.Empty;
            ReplaceDescription = string.Empty;
        }

        /// <summary>
        /// Starts from the private default constructor's values, then sets the names and default value.
        /// </summary>
        public PropertyUpdateInfo(string propertyName, string newPropertyName, string defaultValue) : this()
        {
            CurrentName = propertyName;
            ReplaceName = newPropertyName;
            ReplaceDescription = defaultValue;
        }

        public bool Enabled { get; set; }
        public string CurrentName { get; private set; }
        public string CurrentKey { get; private set; }
        public string CurrentDescription { get; private set; }
        public bool IsCurrentUsed { get; private set; }
        public List<string> Replacements { get; private set; }
        public string ReplaceName { get; set; }
        public string ReplaceDescription { get; private set; }
    }
}

// One class for all parts: it is partial, so a part that needs more members adds them in its own file.
namespace VALRETIA.SolidEdge.Basic
{
    using SolidEdgeFramework_VALRETIA;

    /// <summary>
    /// File properties of a Solid Edge document.
    /// </summary>
    public static partial class SEProperties
    {
        private const string CUSTOM = "Custom";

        /// <summary>The property set "Custom" of a document, or null.</summary>
        private static Properties GetCustomProperties(object document)
        {
            PropertySets sets = (document as SolidEdgeDocument)?.Properties as PropertySets;
            return sets?.Item(CUSTOM);
        }

        private static Property FindProperty(Properties properties, string name)
        {
            if (properties == null)
                return null;
            foreach (Property p in properties)
            {
                if (p.Name == name)
                    return p;
            }
            return null;
        }

        /// <summary>True when the document has a custom property of that name.</summary>
        public static bool TestDocCustomPropertyExists(object document, string name)
        {
            return FindProperty(GetCustomProperties(document), name) != null;
        }

        /// <summary>Sets a custom property, adding it when it is missing. False when the document has no custom properties.</summary>
        public static bool SetDocCustomProperty(object document, string name, object value)
        {
            Properties properties = GetCustomProperties(document);
            if (properties == null)
                return false;

            Property p = FindProperty(properties, name);
            if (p == null)
                properties.Add(name, value);
            else
                p.Value = value;
            return true;
        }
    }
}

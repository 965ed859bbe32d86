// The document properties by a fixed set of IDs. Part of the shared partial SEProperties.
using System;
using System.Globalization;

namespace VALRETIA.SolidEdge.Basic
{
    using SolidEdgeFramework_VALRETIA;

    /// <summary>
    /// The document properties that can be read by ID; the names are the vocabulary of the PROP
    /// fields in the ExpERP preferences (case-sensitive).
    /// </summary>
    public enum EValidPropertyIDs
    {
        Title,
        Subject,
        Author,
        Keywords,
        Comments,
        LastAuthor,
        CreationDate,
        Category,
        Company,
        Manager,
        DocumentNumber,
        Revision,
        ProjectName,
        Status,
        Material
    }

    public static partial class SEProperties
    {
        /// <summary>Property set and property name of each ID.</summary>
        private static void PropertyPlace(EValidPropertyIDs id, out string set, out string name)
        {
            switch (id)
            {
                case EValidPropertyIDs.LastAuthor: set = "SummaryInformation"; name = "Last Author"; return;
                case EValidPropertyIDs.CreationDate: set = "SummaryInformation"; name = "Creation Date"; return;
                case EValidPropertyIDs.Category:
                case EValidPropertyIDs.Company:
                case EValidPropertyIDs.Manager: set = "DocumentSummaryInformation"; name = id.ToString(); return;
                case EValidPropertyIDs.DocumentNumber: set = "ProjectInformation"; name = "Document Number"; return;
                case EValidPropertyIDs.Revision: set = "ProjectInformation"; name = "Revision"; return;
                case EValidPropertyIDs.ProjectName: set = "ProjectInformation"; name = "Project Name"; return;
                case EValidPropertyIDs.Status: set = "ExtendedSummaryInformation"; name = "Status"; return;
                case EValidPropertyIDs.Material: set = "MechanicalModeling"; name = "Material"; return;
                default: set = "SummaryInformation"; name = id.ToString(); return;
            }
        }

        /// <summary>
        /// The text of a document property ("" when the document or the property is missing); also
        /// returned in value. Status is the document status as a number, a date is written as
        /// yyyy-MM-dd HH:mm:ss.
        /// </summary>
        public static string GetDocPropertyByID(object document, EValidPropertyIDs id, ref string value)
        {
            value = "";
            SolidEdgeDocument doc = document as SolidEdgeDocument;
            if (doc == null)
                return value;
            if (id == EValidPropertyIDs.Status)
            {
                value = ((int)doc.Status).ToString(CultureInfo.InvariantCulture);
                return value;
            }
            string setName, propName;
            PropertyPlace(id, out setName, out propName);
            PropertySets sets = doc.Properties as PropertySets;
            Properties props = null;
            if (sets != null)
            {
                foreach (Properties p in sets)
                {
                    if (string.Equals(p.Name, setName, StringComparison.OrdinalIgnoreCase)) { props = p; break; }
                }
            }
            Property prop = FindProperty(props, propName);
            if (prop == null || prop.Value == null)
                return value;
            object v = prop.Value;
            value = v is DateTime ? ((DateTime)v).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
                                  : Convert.ToString(v, CultureInfo.InvariantCulture);
            return value;
        }
    }
}

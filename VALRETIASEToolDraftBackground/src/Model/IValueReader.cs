using SolidEdgeDraft_VALRETIA;

namespace VALRETIA.SETool.DraftBackground.Model
{
    /// <summary>
    /// Reads named values from the document set by ChangeDocument; call that before
    /// ReadValueByName.
    /// </summary>
    interface IValueReader
    {
        /// <summary>
        /// Einfügen des zu Verwendenden Dokumentes.
        /// </summary>
        /// <param name="seDocument"></param>
        void ChangeDocument(DraftDocument seDocument);
        /// <summary>
        /// Read the value from the Document set above
        /// </summary>
        /// <param name="name">Namespace and the custom value name without imaginare signs</param>
        /// <returns>String value</returns>
        string ReadValueByName(string name);
    }
}

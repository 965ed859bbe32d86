using SolidEdgeDraft_VALRETIA;

namespace VALRETIA.SETool.DraftBackground.Model
{
    /// <summary>
    /// Interface for background sheet texts
    /// </summary>
    interface IUpdatebleSheetTexts
    {

        /// <summary>
        /// Inject of current document
        /// </summary>
        /// <param name="seDocument"></param>
        void ChangeDocument(DraftDocument seDocument);

        /// <summary>
        /// Count of text elements with valid key in background texts
        /// </summary>
        /// <param name="sheet"></param>
        /// <returns></returns>
        int BackgroundTemplateTextsCount(Sheet sheet);

        /// <summary>
        /// Update all sheet texts in background with content from visible texts
        /// </summary>
        /// <param name="sheet">Destination Draft document sheet</param>
        void UpdateSheetTexts(Sheet sheet);
    }

}

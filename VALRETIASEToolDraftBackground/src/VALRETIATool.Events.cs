// The event registration of the partial class VALRETIATool (the event handlers are in VALRETIATool.cs).
namespace VALRETIA.SETool.DraftBackground
{
    public partial class VALRETIATool
    {
        /// <summary>
        /// Hooks the application events whose handlers refresh the sheet texts.
        /// </summary>
        private void RegisterApplEvents()
        {
            if (_EdgeAppEvents == null)
                return;
            _EdgeAppEvents.BeforeDocumentSave += EdgeAppEvents_BeforeDocumentSave;
            _EdgeAppEvents.BeforeDocumentPrint += EdgeAppEvents_BeforeDocumentPrint;
            _EdgeAppEvents.AfterActiveDocumentChange += EdgeAppEvents_AfterActiveDocumentChange;
            _EdgeAppEvents.AfterCommandRun += EdgeAppEvents_AfterCommandRun;
        }

        /// <summary>
        /// Removes the handlers hooked by RegisterApplEvents.
        /// </summary>
        private void UnregisterApplEvents()
        {
            if (_EdgeAppEvents == null)
                return;
            _EdgeAppEvents.BeforeDocumentSave -= EdgeAppEvents_BeforeDocumentSave;
            _EdgeAppEvents.BeforeDocumentPrint -= EdgeAppEvents_BeforeDocumentPrint;
            _EdgeAppEvents.AfterActiveDocumentChange -= EdgeAppEvents_AfterActiveDocumentChange;
            _EdgeAppEvents.AfterCommandRun -= EdgeAppEvents_AfterCommandRun;
        }
    }
}

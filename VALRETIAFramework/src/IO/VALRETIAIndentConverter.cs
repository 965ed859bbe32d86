// DraftBackground, DrawingFinder, ExpERP and LngSw set Indent around their log lines. It only holds
// the indent depth the tools set; nothing lays it out.
namespace VALRETIA.Framework.IO
{
    /// <summary>Indent depth for log lines, set by the tools before and after a block of log lines.</summary>
    public static class VALRETIAIndentConverter
    {
        /// <summary>Number of indent steps for the following log lines (0 = none).</summary>
        public static int Indent { get; set; }
    }
}

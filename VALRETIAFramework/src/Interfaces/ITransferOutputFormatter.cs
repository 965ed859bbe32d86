namespace VALRETIA.Framework.Interfaces
{
    /// <summary>
    /// interface for a TransferOutput, a interface implementationdefining the concrete output destination. E.g. XML file, CSV, XLS, CVS, Clipboard, Database, ...
    /// </summary>
    public interface ITransferOutputFormatter
    {
        /// <summary>
        /// this is set to the error text in case of false return value of any methods below
        /// </summary>
        string ErrText { get; set; }

        /// <summary>
        /// Prepare the output, e.g. create the data source, the file stream or other required things
        /// </summary>
        bool InitOutput(ITransferOutputOptions OOptions, ITransferInputParser TOptions);

        /// <summary>
        /// writes the whole nodes portion incl header and footer
        /// </summary>
        bool WriteNodes(ITransferOptions TOptions, ITransferInputParser InParser);

        /// <summary>
        /// writes the whole BOM structure portion incl header and footer
        /// </summary>
        bool WriteBom(ITransferOptions TOptions, ITransferInputParser InParser);

        /// <summary>
        /// writes footers if needed and closes output and cleans up resources
        /// </summary>
        bool FinalizeOuput();
    }

}

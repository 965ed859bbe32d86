/*
 * Settings an output formatter reads: the target path and encoding, how nodes and the BOM are
 * spread over files, the file name patterns, and for the node and BOM sections their name, header,
 * title, one-field-per-line and separator choices. The three nested enums select the file layout.
 */
using System.ComponentModel;

namespace VALRETIA.Framework.Interfaces
{
    /// <summary>
    /// this interface defines a so far base interface for TransferOutput. The implementation then defines all relevant parameters for the output, e.g. destination path etc.
    /// </summary>
    public interface ITransferOutputOptions
    {


        string TargetPath { get; set; }

        EOutputMode OutputGeneralMode { get; set; }

        string OutputEncoding { get; set; }

        EOutputNodeMode OutputNodesMode { get; set; }

        EOutputBomMode OutputBomMode { get; set; }

        bool DoBOMBottomUp { get; set; }

        bool DeleteExistingFiles { get; set; }

        bool DoTrailingSeparators { get; set; }

        string NodeFilePattern { get; set; }

        string BomFilePattern { get; set; }

        string NodeSectionName { get; set; }

        bool EnableNodeHeader { get; set; }

        bool EnableFieldTitles { get; set; }

        bool OneFieldPerLine { get; set; }

        string NodeFieldSeparator { get; set; }

        string NodeTitleSeparator { get; set; }

        string BomSectionName { get; set; }

        bool EnableBomHeader { get; set; }

        bool EnableBomTitles { get; set; }

        bool OneBomFieldPerLine { get; set; }

        string BomFieldSeparator { get; set; }

        string BomTitleSeparator { get; set; }

        /// <summary>
        /// The Description texts give the label for each choice: only nodes, nodes and BOM in one
        /// file, or nodes and BOM in separate files.
        /// </summary>
        public enum EOutputMode
        {
            [Description("Only output of top assembly and the assembled parts/sub assemblies (nodes) information")]
            OnlyNodes,
            [Description("Output one file with information of all nodes (parts and assemblies) and the BOM structure")]
            NodesAndBOMInOneFile,
            [Description("Output nodes (parts and assemblies) and BOM structure in separate files")]
            SeparateNodesAndBOM
        }

        /// <summary>
        /// Chooses whether all nodes go into one file or each element gets its own.
        /// </summary>
        public enum EOutputNodeMode
        {
            AllInOneFile,
            SeparateEachElement
        }

        /// <summary>
        /// Chooses whether the whole BOM goes into one file or each BOM level gets its own.
        /// </summary>
        public enum EOutputBomMode
        {
            AllInOneFile,
            SeparateEachBomLevel
        }
    }
}

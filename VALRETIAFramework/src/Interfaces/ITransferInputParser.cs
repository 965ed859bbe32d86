using System.Collections.Generic;
using System.Globalization;

namespace VALRETIA.Framework.Interfaces
{
    /// <summary>
    /// this interface defines a basic Transfer
    /// </summary>
    public interface ITransferInputParser
    {
        /// <summary>
        /// the process options
        /// </summary>
        ITransferOptions TConfig { get; }

        /// <summary>
        /// the definition of the top element to transfer
        /// </summary>
        ITransferOptions.TransferElement TopElement { get; set; }

        /// <summary>
        /// the list of actually existing nodes to transfer for the top element
        /// </summary>
        List<ITransferOptions.TransferElement> ElementList { get; set; }

        /// <summary>
        /// the list of unique assemblies from the list of nodes to transfer; required if each node shall be transferred separatly
        /// </summary>
        List<ITransferOptions.TransferElement> UniqueAsmElementList { get; set; }

        /// <summary>
        /// the count of all nodes to transfer including the top element
        /// </summary>
        int NodeCount { get; set; }

        /// <summary>
        /// the actual maximum level while transferring the BOM structure
        /// </summary>
        int BomLevelMax { get; set; }

        /// <summary>
        /// the format provider of the used language
        /// </summary>
        CultureInfo FormatProvider { get; set; }

        /// <summary>
        /// this is set to the error text in case of false return value of a call of ReadInputItems
        /// </summary>
        string ErrText { get; set; }

        /// <summary>
        /// reads all the items to transfer based on the given sources, the returned result ins a list of string arrays each representing on part or assembly(depending on the used flags in the ITransferOptions structure) and containing the list of the fields as readen form the source
        /// </summary>
        bool ReadInputItems();
        /// <summary>
        /// returns one value per configured element field for a single node
        /// </summary>
        List<ITransferOptions.TransferFieldData> ReadInputNodeValuesForItem(ITransferOptions.TransferElement Item);
        /// <summary>
        /// returns one row of field values per BOM line under the given item
        /// </summary>
        List<List<ITransferOptions.TransferFieldData>> ReadInputBomValuesForItem(ITransferOptions.TransferElement Item);
        /// <summary>
        /// returns the BOM rows for the whole structure starting at the given top element, rather
        /// than for a single item
        /// </summary>
        List<List<ITransferOptions.TransferFieldData>> ReadInputBomValuesForTopElement(ITransferOptions.TransferElement TopElement);
    }
}

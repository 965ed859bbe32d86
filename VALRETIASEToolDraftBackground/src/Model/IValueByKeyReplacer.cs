using System.Collections.Generic;

namespace VALRETIA.SETool.DraftBackground.Model
{
    /// <summary>
    /// Finds *Key* markers in background texts and swaps them for values read from the document.
    /// </summary>
    interface IValueByKeyReplacer
    {
        /// <summary>
        /// Get the Key from the selectedElement string
        /// </summary>
        /// <param name="templateElement">Background-Item to be updated</param>
        /// <returns>The Key strgin in the element text</returns>
        List<string> GetKeysFromText(object templateElement);

        /// <summary>
        /// Get the value source-key for the selectedElement string
        /// </summary>
        /// <param name="templateElement"></param>
        /// <param name="sheetName"></param>
        /// <returns></returns>
        List<string> GetValueSourceKeysFromText(object templateElement, string sheetName);

        /// <summary>
        /// Transform the value source-key to an valid drwg3-Namespace
        /// </summary>
        /// <param name="key">Name or KEY value from the document</param>
        /// <param name="sheetName">The name of the background sheet</param>
        /// <returns></returns>
        string KeyToValueSourceKey(string key, string sheetName);

        /// <summary>
        /// Replace the *Key*-values in an template text
        /// </summary>
        /// <param name="templateText">The text to be replcaed</param>
        /// <param name="key">The Key, i.g. *DocNr*</param>
        /// <param name="newValue">The value, i.g. 8.576.123-045</param>
        /// <returns>The new text which should be written i.g. 8.576.123-045 Ausf N</returns>
        string ReplaceKeyTexts(string templateText, string key, string newValue);
    }
}

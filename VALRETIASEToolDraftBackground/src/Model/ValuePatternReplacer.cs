using System.Collections.Generic;
using VALRETIA.Framework.Text;
using SolidEdgeFrameworkSupport_VALRETIA;

namespace VALRETIA.SETool.DraftBackground.Model
{
    /// <summary>
    /// Finds marked tokens in text boxes and balloons and replaces them, using only the begin part
    /// of the start marker together with the end marker.
    /// </summary>
    class ValuePatternReplacer : IValueByKeyReplacer
    {
        #region members

        /// <summary>
        /// Start pattern to search
        /// </summary>
        private readonly string _StartPattern;

        /// <summary>
        /// End pattern to search
        /// </summary>
        private readonly string _EndPattern;

        /// <summary>
        /// Only the first pattern part as start pattern
        /// </summary>
        private readonly string _StartPatternBegin;

        #endregion

        /// <summary>
        /// Constructor of for this interface implementation
        /// </summary>
        /// <param name="textPattern"></param>
        /// <param name="textPatternStart"></param>
        /// <param name="endPattern"></param>
        public ValuePatternReplacer(string textPattern, string textPatternStart, string endPattern)
        {
            _StartPattern = textPattern;
            _StartPatternBegin = textPatternStart;
            _EndPattern = endPattern;
        }

        /// <summary>
        /// Search for token keys in the dataset
        /// </summary>
        /// <param name="templateElement"></param>
        /// <returns>list with keys without any start and end pattern</returns>
        public List<string> GetKeysFromText(object templateElement)
        {
            // check both type of templates
            TextBox textElement = templateElement as TextBox;
            Balloon balloonElement = templateElement as Balloon;
            // Elements that are neither a text box nor a balloon give null rather than an empty
            // list, so callers must check for null.
            if (textElement == null && balloonElement == null)
                return null;

            // At most one of the two elements is non-null; the other contributes "".
            return (GetTextFromElement(textElement) + GetTextFromElement(balloonElement)).MarkedTokens(_StartPatternBegin, _EndPattern);
        }

        /// <summary>
        /// Get the text value of the element (textbox)
        /// </summary>
        /// <param name="textBox"></param>
        /// <returns></returns>
        private string GetTextFromElement(TextBox textBox)
        {
            if (textBox == null)
                return "";

            return textBox.Text;
        }

        /// <summary>
        /// Get the text value of the element (Baloon)
        /// </summary>
        /// <param name="callout"></param>
        /// <returns></returns>
        private string GetTextFromElement(Balloon callout)
        {
            // Only balloons whose Callout value is 1 give text; any other balloon counts as having
            // no tokens.
            if (callout == null || callout.Callout != 1)
                return "";

            return callout.BalloonText;
        }

        public List<string> GetValueSourceKeysFromText(object templateElement, string sheetName)
        {
            List<string> keys = GetKeysFromText(templateElement);

            List<string> _valueSourceKeys = new List<string>();

            // Gives an empty list when the element is neither a text box nor a balloon, because the key list is
            // then null.
            foreach (string token in keys ?? new List<string>())
                _valueSourceKeys.Add(KeyToValueSourceKey(token, sheetName));

            return _valueSourceKeys;
        }

        public string KeyToValueSourceKey(string token, string sheetName)
        {
            // Keys are qualified by sheet, so the same token on two sheets gives distinct keys,
            // e.g. "TITLE" on "Sheet1" gives "TITLE_Sheet1".
            return token + "_" + sheetName;
        }

        /// <summary>
        /// replace a key with a new text value
        /// </summary>
        /// <param name="TemplateText">complete text</param>
        /// <param name="key">key to replace</param>
        /// <param name="newValue">new value</param>
        /// <returns>new complete text</returns>
        public string ReplaceKeyTexts(string TemplateText, string key, string newValue)
        {
            return TemplateText.ReplaceAllTokens(key, newValue, _StartPatternBegin, _EndPattern);
        }
    }
}

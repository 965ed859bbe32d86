using VALRETIA.SolidEdge.Extensions;
using SolidEdgeDraft_VALRETIA;
using SolidEdgeFramework_VALRETIA;
using System.Linq;

namespace VALRETIA.SETool.DraftBackground.Model
{
    /// <summary>
    /// IValueReader reading form solid edge draft custom properties
    /// </summary>
    class CustomPropertyValueReader : IValueReader
    {
        #region properties

        /// <summary>
        /// Null until ChangeDocument is called, in which case every read returns null.
        /// </summary>
        public DraftDocument SEDocument { get; private set; }

        #endregion

        /// <summary>
        /// Re-assign the reader to a new solid edge draft document
        /// </summary>
        /// <param name="seDocument"></param>
        public void ChangeDocument(DraftDocument seDocument)
        {
            SEDocument = seDocument;
        }

        /// <summary>
        /// Method to read a value by name
        /// </summary>
        /// <param name="name">name of the value</param>
        /// <returns>value with this name</returns>
        public string ReadValueByName(string name)
        {
            // Null means "no value" for every caller of this reader, whether the document or the
            // property is missing.
            if (SEDocument == null)
                return null;

            // get the first custom property with same name or null
            var prop = ((PropertySets)SEDocument.Properties).EnumerateCustomProperties().FirstOrDefault(p => p.Name == name);
            if (prop == null)
                return null;

            // Values of any property type are turned into text with ToString, so numbers and dates
            // follow the current culture.
            return prop.Value.ToString();
        }
    }

    /// <summary>
    /// Interface to read a value from a dictionary
    /// </summary>
    class DictionaryValueReader : IValueReader
    {
        #region properties

        /// <summary>
        /// Value array with key-value pairs
        /// </summary>
        internal System.Collections.Generic.Dictionary<string, string> Values { get; private set; }

        #endregion

        /// <summary>
        /// Hidden so the reader is built from a dictionary; a null dictionary is still accepted and
        /// makes every read return null.
        /// </summary>
        private DictionaryValueReader() { }

        /// <summary>
        /// IValueReader implementation for a value dictionary
        /// </summary>
        /// <param name="valueDictionary"></param>
        public DictionaryValueReader(System.Collections.Generic.Dictionary<string, string> valueDictionary)
        {
            this.Values = valueDictionary;
        }

        /// <summary>
        /// Method to read a value by name
        /// </summary>
        /// <param name="name">name of the value</param>
        /// <returns>value with this name</returns>
        public string ReadValueByName(string name)
        {
            if (Values == null)
                return null;

            // Lookup follows the comparer of the given dictionary, which is case sensitive unless
            // the caller chose otherwise.
            if(Values.ContainsKey(name))
                return Values[name];

            return null;
        }

        /// <summary>
        /// There no document but the method must be implemented
        /// </summary>
        /// <param name="seDocument"></param>
        public void ChangeDocument(DraftDocument seDocument)
        {
        }
    }
}

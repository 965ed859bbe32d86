/*
 * Filters and key helpers that pick drawing elements for value replacement. Each filter casts its
 * loosely typed collection to groups, balloons or text boxes and returns an empty list when the
 * cast fails. None of the filters uses the sheet name it is given. ValueGroupReplacer builds keys
 * from the name of the group that owns a text box and joins them with the sheet name, so the same
 * group gets a separate value key on each sheet.
 */
using System.Collections.Generic;
using System.Linq;
using VALRETIA.SolidEdge.Extensions;
using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;

namespace VALRETIA.SETool.DraftBackground.Model
{
    class TextBoxGroupFilter : IElementFilter
    {
        private List<string> _GroupNames;

        public TextBoxGroupFilter(List<string> groupNames)
        {
            _GroupNames = groupNames;
        }

        public List<object> FilterElements(object bgElements,string sheetName)
        {
            List<object> textBoxGroupColl = new List<object>();
            Groups groups = bgElements as Groups;
            if (groups == null) return textBoxGroupColl;

            // Results follow the order of the given names. A name with no matching group, or whose
            // group holds no text boxes, adds nothing, and a repeated name adds the same text box
            // twice.
            foreach (var groupName in _GroupNames)
            {
                Group group = groups?.EnumerateGroups().FirstOrDefault (g => g.UserDefinedName == groupName);
                
                if (group != null && group.TextBoxes.Count > 0)
                {
                    // Only the first text box of the group is taken, since Item is 1-based.
                    textBoxGroupColl.Add(group?.TextBoxes?.Item(1));
                }
            }

            return textBoxGroupColl;
        }
    }

    class CalloutTextPatternFilter: IElementFilter
    {
        private readonly string _StartPattern;
        private readonly string _EndPattern;
        private readonly string _StartPatternBegin;

        public CalloutTextPatternFilter(string textPattern, string textPatternStart, string endPattern)
        {
            _StartPattern = textPattern;
            _StartPatternBegin = textPatternStart;
            _EndPattern = endPattern;
        }
        public List<object> FilterElements(object CalloutCollection, string sheetName)
        {
            List<object> calloutCollOut = new List<object>();
            Balloons calloutColl = CalloutCollection as Balloons;

            if (calloutColl == null) return calloutCollOut;

            // Keeps each balloon whose text contains the start pattern, using a case-sensitive
            // ordinal match.
            foreach (Balloon callout in calloutColl.EnumerateBalloons().Where(t => t.BalloonText.Contains(_StartPattern)))
            {
                calloutCollOut.Add(callout);
            }

            return (calloutCollOut);
        }
    }

    class TextBoxTextPatternFilter : IElementFilter
    {
        private readonly string _StartPattern;
        private readonly string _EndPattern;
        private readonly string _StartPatternBegin;

        public TextBoxTextPatternFilter(string textPattern, string textPatternStart, string endPattern)
        {
            _StartPattern = textPattern;
            _StartPatternBegin = textPatternStart;
            _EndPattern = endPattern;
        }
        public List<object> FilterElements(object textBoxCollection,string sheetName)
        {
            List<object> textBoxCollOut = new List<object>();
            TextBoxes textBoxColl = textBoxCollection as TextBoxes;
            if (textBoxColl == null) return textBoxCollOut;

            // Applies the same rule as the balloon filter to the text of each text box.
            foreach (TextBox textBox in textBoxColl?.EnumerateTextBoxes().Where(t => t.Text.Contains(_StartPattern)))
            {
                textBoxCollOut.Add(textBox);
            }

            return (textBoxCollOut);
        }
    }

    class ValueGroupReplacer : IValueByKeyReplacer
    {
        private List<string> _GroupNames;

        public ValueGroupReplacer(List<string> groupNames)
        {
            this._GroupNames = groupNames;
        }

        public List<string> GetKeysFromText(object templateElement)
        {
            List<string> key = new List<string>();

            // The key is the UserDefinedName of the group that directly owns the text box. The
            // method returns null when the element is not a text box or is not inside a group.
            Group readFromGroup = (templateElement as TextBox)?.Parent as Group;

            if (readFromGroup == null) return null;

            key.Add(readFromGroup.UserDefinedName);

            return key;
        }

        public List<string> GetValueSourceKeysFromText(object templateElement,string sheetName)
        {
            List<string> key = new List<string>();

            Group readFromGroup = (templateElement as TextBox)?.Parent as Group;

            // Unlike GetKeysFromText, this returns an empty list rather than null when there is no
            // owning group.
            if (readFromGroup == null) return key;

            key.Add(KeyToValueSourceKey(readFromGroup.UserDefinedName,sheetName));

            return key;
        }

        public string KeyToValueSourceKey(string key,string sheetName)
        {
           // For example, key "Title" on sheet "Sheet1" gives "Title_Sheet1".
           return (key + "_" + sheetName);
        }
        /// <summary>
        /// The template text and key are ignored, so the whole text is replaced by the new value.
        /// </summary>
        public string ReplaceKeyTexts(string TemplateText, string key, string newValue)
        {
            return newValue;
        }
    }

}

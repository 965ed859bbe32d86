namespace VALRETIA.SolidEdge.Model
{
    using Microsoft.VisualBasic;
    using SolidEdgeFramework_VALRETIA;

    /// <summary>
    /// String attributes of one attribute set (AttributeListName) on a Solid Edge element.
    /// </summary>
    public class SEAttributes
    {
        /// <summary>Name of the attribute set that is read and written.</summary>
        public string AttributeListName { get; set; }

        /// <summary>Attribute sets of any element (late bound, like the COM property).</summary>
        private static AttributeSets GetAttributeSets(object element)
        {
            if (element == null)
                return null;
            return Interaction.CallByName(element, "AttributeSets", CallType.Get) as AttributeSets;
        }

        private AttributeSet GetAttributeSet(object element)
        {
            AttributeSets sets = GetAttributeSets(element);
            if (sets == null || !sets.IsAttributeSetPresent(AttributeListName))
                return null;
            return sets.Item(AttributeListName);
        }

        /// <summary>Number of attributes in the set on the element (0 when the set is missing).</summary>
        public int get_AttributesCount(object element)
        {
            AttributeSet set = GetAttributeSet(element);
            return (set == null) ? 0 : set.Count;
        }

        /// <summary>Value of an attribute, or null when the set or the attribute is missing.</summary>
        public string GetAttributeByName(object element, string name)
        {
            AttributeSet set = GetAttributeSet(element);
            if (set == null || !set.IsAttributePresent(name))
                return null;
            return set.Item(name).Value?.ToString();
        }

        /// <summary>Writes a string attribute, creating the set and the attribute when missing.</summary>
        public void SetAttributeByName(object element, string name, string value)
        {
            AttributeSets sets = GetAttributeSets(element);
            if (sets == null)
                return;
            AttributeSet set = sets.IsAttributeSetPresent(AttributeListName) ? sets.Item(AttributeListName) : sets.Add(AttributeListName);
            if (!set.IsAttributePresent(name))
                set.Add(name, AttributeTypeConstants.seStringUnicode);
            set.Item(name).Value = value;
        }
    }
}

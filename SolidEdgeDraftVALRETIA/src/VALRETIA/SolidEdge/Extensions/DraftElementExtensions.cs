/*
 * Wraps Solid Edge COM collections as typed, lazy sequences. Nothing is read until the sequence is
 * iterated, and each new iteration walks the collection again.
 */
namespace VALRETIA.SolidEdge.Extensions
{
    using System.Collections.Generic;
    using SolidEdgeFramework_VALRETIA;
    using SolidEdgeFrameworkSupport_VALRETIA;

    static public class DraftElementExtensions
    {
        static public IEnumerable<Group> EnumerateGroups(this Groups groups)
        {
            // Each element is cast to Group as it is reached, so an element of another type throws
            // during iteration, not at the call.
            foreach (Group group in groups)
            {
                yield return group;
            }
        }

        static public IEnumerable<Balloon> EnumerateBalloons(this Balloons balloons)
        {
            foreach (Balloon balloon in balloons)
            {
                yield return balloon;
            }
        }

        static public IEnumerable<TextBox> EnumerateTextBoxes(this TextBoxes textBoxes)
        {
            foreach (TextBox textBox in textBoxes)
            {
                yield return textBox;
            }
        }

        /// <summary>The properties of the set "Custom" (empty when there is none).</summary>
        static public IEnumerable<Property> EnumerateCustomProperties(this PropertySets propertySets)
        {
            // A null propertySets, or a null "Custom" set, ends the sequence at once with no
            // items. The lookup runs on first iteration.
            Properties custom = propertySets?.Item("Custom");
            if (custom == null)
                yield break;
            foreach (Property property in custom)
            {
                yield return property;
            }
        }
    }
}

/*
 * Maps one XML element to a UtilityAction by its element name, compared without regard to case.
 * Target calls it for each descendant of a target element.
 */
using System.Xml.Linq;

namespace braraVio.OdbUtil.Model
{
    public class ActionFactory
    {
        public static UtilityAction CreateFrom(XElement element)
        {
            var node = element.Name.LocalName;
            UtilityAction action = null;

            // A 'property' element becomes a PropertyAction whose Value is the element text and
            // whose Name is its 'name' attribute. Every other name, including the two listed
            // below, returns null, and Target drops those results.
            switch (node.ToLowerInvariant())
            {
                case "property":
                    action = new PropertyAction
                             {
                                Value = element.Value,
                                Name = element.Attribute("name").Value
                             };
                    break;
                case "checkonsave":
                    break;
                case "errormessage":
                    break;
            }

            return action;
        }

    }
}

/*
 * Maps an XML element to a UtilityAction by its lower-cased local name. Only "property" is
 * recognized; any other element yields null, and Target drops those.
 */
using System.Xml.Linq;

namespace braraVio.OdbPropertyManager.Model
{
  public class ActionFactory
  {
    public static UtilityAction CreateFrom( XElement element )
    {
      var name = element.Name.LocalName;
      UtilityAction result = null;
      switch (name.ToLowerInvariant())
      {
        case "property":
          // A property element with no name attribute throws NullReferenceException here.
          result = new PropertyAction { Value = element.Value, Name = element.Attribute( "name" ).Value };
          break;
      }

      return result;
    }
  }
}

/*
 * Holds one table/field pair and the actions to run on it, built from a "target" XML element.
 * CreateFromXNode throws ArgumentOutOfRangeException when the table or field attribute is absent
 * or empty.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using braraVio.Common.Extensions;

namespace braraVio.OdbPropertyManager.Model
{
  public class Target
  {
    public string Field { get; set; }

    public string Table { get; set; }

    public static Target CreateFromXNode( XElement node )
    {
      var table = node.Attribute( "table" );
      if (table == null || string.IsNullOrEmpty( table.Value ))
        throw new ArgumentOutOfRangeException( nameof( node ), "Attribute 'table' not set" );
      var field = node.Attribute( "field" );
      if (field == null || string.IsNullOrEmpty( field.Value ))
        throw new ArgumentOutOfRangeException( nameof( node ), "Attribute 'field' not set" );

      var target = new Target { Field = field.Value, Table = table.Value };

      // All descendants are converted, not only direct children, so nested elements count too.
      // Unrecognized elements become null and are filtered out.
      node.Descendants()
        .Select( ActionFactory.CreateFrom )
        .Where( action => action != null )
        .ForEach( action => target.Actions.Add(action) );

      return target;
    }

    public IList<UtilityAction> Actions { get; } = new List<UtilityAction>();
  }
}

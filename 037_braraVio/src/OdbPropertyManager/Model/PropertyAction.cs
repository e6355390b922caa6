/*
 * Sets one named property on a field. A missing property is created; an existing one is written
 * only when its value differs.
 */
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Interop.DbServer;

namespace braraVio.OdbPropertyManager.Model
{
  public class PropertyAction : UtilityAction
  {
    public string Name { get; set; }

    public override void ExecuteOn(Field field)
    {
      if (!field.Properties.IsItem( Name ))
      {
        field.Properties.Create(Name,Value);
        _logger.Info( $"Property {Name} was created" );

        return;
      }

      var currentValue = field.Properties[ Name ].Value;

      // A null current value is always overwritten. The stored object's Equals decides the match,
      // so a stored non-string such as the number 5 never equals the string "5" and gets
      // rewritten.
      if (currentValue != null && currentValue.Equals( Value ))
        return;

      field.Properties[ Name ].Value = Value;
      _logger.Info($"Property {Name} was modified");
    }

    private static readonly ILog _logger = LoggerExtensions.Logger(typeof(PropertyAction));
  }
}

/*
 * Base for field actions; each subclass applies its string Value to a Field.
 */
using braraVio.Interop.DbServer;

namespace braraVio.OdbPropertyManager.Model
{
  public abstract class UtilityAction
  {
    public abstract void ExecuteOn(Field field);

    public string Value { get; set; }
  }
}

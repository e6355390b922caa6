/*
 * Sets a named field property to Value. The property is created when absent and left untouched
 * when its value already equals Value; a console message is printed on each create or change.
 */
using System;
using braraVio.Interop.DbServer;
using braraVio.OdbUtil.Properties;

namespace braraVio.OdbUtil.Model
{
    public class PropertyAction : UtilityAction
   {
      public override void ExecuteOn(Field field)
      {
			if (!field.Properties.IsItem(Name))
			{
				field.Properties.Create(Name, Value);
				Console.WriteLine(Resources.PropertyCreated, Name, Value);
			}
			else if (field.Properties[Name].Value.Equals(Value))
			{
				return;
			}
			else
			{
				field.Properties[Name].Value = Value;
				Console.WriteLine(Resources.PropertyChanged, Name, Value);
			}
		}

		public string Name { get; set; }
	}
}

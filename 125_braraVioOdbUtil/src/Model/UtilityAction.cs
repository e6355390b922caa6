/*
 * Base for the actions run on a database field. Each action carries a text Value taken from the
 * definitions file.
 */
using braraVio.Interop.DbServer;

namespace braraVio.OdbUtil.Model
{
	public abstract class UtilityAction
	{

		public string Value { get; set; }

		#region Constructors
		protected UtilityAction()
		{ 
		}
		#endregion

		#region Methods
			public abstract void ExecuteOn(Field field);
		#endregion
	}
}

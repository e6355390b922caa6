/*
 * Plain error record filled by callers. It names the table and field, a COM error code, a message
 * and message key, and the type name of the exception.
 */
using braraVio.OrgDataFacade.ComponentModel;
using braraVio.OrgDataFacade.Public.ComponentModel;

namespace braraVio.OrgDataFacade.ComponentModel
{
	public class DataOperationError : IDataOperationError
	{
		#region Implementation of IDataOperationError

		public int ComError { get; set; }

		public string ExceptionTypename { get; set; }

		public string Fieldname { get; set; }

		public string Message { get; set; }

		public string MessageKey { get; set; }

		public string Tablename { get; set; }

		#endregion //Implementation of IDataOperationError

		/// <summary>
		/// Null properties appear as empty text in the interpolated string. A fresh instance prints
		/// "DataOperationError [table=|field=|com=0|message=]".
		/// </summary>
		public override string ToString()
		{
			return $"DataOperationError [table={Tablename}|field={Fieldname}|com={ComError}|message={Message}]";
		}
	}
}

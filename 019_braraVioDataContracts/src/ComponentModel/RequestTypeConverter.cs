using Newtonsoft.Json.Converters;

namespace braraVio.Data.Contracts.ComponentModel
{
	/// <summary>
	/// Writes a DataRequestType by its flag names ("Read, IsList") and reads them back.
	/// </summary>
	public class RequestTypeConverter : StringEnumConverter
	{
	}
}

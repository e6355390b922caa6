using Newtonsoft.Json;

namespace braraVio.Common.Contracts.Json
{
	/// <summary>
	/// An entity that writes itself to JSON and fills itself from JSON.
	/// </summary>
	public interface IJsonSerializable
	{
		void ParseJson(string jsonString, JsonSerializerSettings serializerSettings = null);

		string ToJson(JsonSerializerSettings serializerSettings = null);
	}

	public interface IJsonSerializable<T> : IJsonSerializable
	{
	}
}

/*
 * Carries one relation entry (name, oid, value and a read flag) and round-trips it through
 * BinaryFormatter byte arrays and JSON strings. The static CreateFrom overloads rebuild an
 * instance from the data that ToBinaryData and ToJson produce. Every conversion logs a failure
 * through the shared class logger and rethrows the same exception with `throw;`, so callers still
 * see the original error and stack. The properties have private setters and are filled only by the
 * constructor or by the deserializers.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Security.Permissions;
using System.Security.Policy;
using log4net;
using Newtonsoft.Json;
using braraVio.Common.Diagnostics;
using braraVio.OrgDataFacade.Public.ComponentModel;

namespace braraVio.OrgDataFacade.ComponentModel
{
	[Serializable]
	public class OrgDataRelationsResult : IRelationsResult
	{
		private static readonly ILog _logger = LoggerExtensions.Logger(typeof(OrgDataRelationsResult));

		#region Implementation of IRelationsResult

		public bool CanRead { get; private set; } = false;

		public string Name { get; private set; } = null;

		public string Oid { get; private set; } = null;

		public string Value { get; private set; } = null;

		public static IRelationsResult CreateFrom(byte[] binaryData)
		{
			try
			{
				// The binder lets through only this class's own full type name. Any other type
				// named in the stream makes BindToType throw a SerializationException, which is
				// logged and rethrown below.
				var formatter = new BinaryFormatter { Binder = new RelationsResultBinder() };

				using (var memStream = new MemoryStream(binaryData))
				{
					// If the root object is not an IRelationsResult, the as cast yields null
					// rather than throwing.
					return formatter.Deserialize(memStream) as IRelationsResult;
				}
			}
			catch (Exception ex)
			{
				_logger.Error(ex, "FAILED de-serializing from binary array!");
				throw;
			}
		}

		public static IRelationsResult CreateFrom(string jsonString)
		{
			try
			{
				// The class has no parameterless constructor, so Json.NET builds the instance
				// through the public constructor and matches JSON property names to its parameter
				// names. Renaming those parameters therefore breaks reading.
				return JsonConvert.DeserializeObject<OrgDataRelationsResult>(jsonString);
			}
			catch (Exception ex)
			{
				_logger.Error(ex, "FAILED de-serializing from JSON string!");
				throw;
			}
		}

		public byte[] ToBinaryData()
		{
			var formatter = new BinaryFormatter();

			try
			{
				using (var memStream = new MemoryStream())
				{
					formatter.Serialize(memStream, this);
					return memStream.ToArray();
				}
			}
			catch (Exception ex)
			{
				_logger.Error(ex, "FAILED serializing to binary data!");
				throw;
			}
		}

		public string ToJson()
		{
			try
			{
				// TypeNameHandling.All adds a $type entry to the output that names the .NET type.
				return JsonConvert.SerializeObject(this,
				                                   new JsonSerializerSettings
				                                   {
					                                   TypeNameHandling = TypeNameHandling.All
				                                   });
			}
			catch (Exception ex)
			{
				_logger.Error(ex, "FAILED serializing to JSON string!");
				throw;
			}
		}
		#endregion //Implementation of IRelationsResult

		public OrgDataRelationsResult(string name, string oid, string value, bool canRead)
		{
			CanRead = canRead;
			Name = name;
			Oid = oid;
			Value = value;
		}

		private sealed class RelationsResultBinder : SerializationBinder
		{
			public override Type BindToType(string assemblyName, string typeName)
			{
				if (typeName == typeof(OrgDataRelationsResult).FullName)
				{
					return typeof(OrgDataRelationsResult);
				}

				throw new SerializationException($"Type '{typeName}' is not allowed!");
			}
		}
	}
}

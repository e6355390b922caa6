/*
 * Carries one page of query results (position, index, oid, record count, success, table, value,
 * the item list and its element type) and moves it through BinaryFormatter or Json.NET. The
 * generic ListQueryResult<T> is a typed view over the untyped base list and adds typed factories
 * on top of the base ones. Reading from binary or JSON passes every type name through
 * ModelTypeBinder, an allow-list; writing does not use it.
 */
namespace braraVio.OrgDataFacade.Public.Model
{
    using System;
	using System.Collections;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Runtime.Serialization;
	using System.Runtime.Serialization.Formatters.Binary;
    using Common.Diagnostics;
    using log4net;
    using Newtonsoft.Json;
    using ComponentModel;

	[Serializable]
	[DataContract]
    public class ListQueryResult<T> : ListQueryResult, IListQueryResult<T> where T : class, IOrgDataIdentification
    {
		private static readonly ILog _logger = LoggerExtensions.Logger(typeof(ListQueryResult<T>));

        /// <summary>
        /// Hidden from both serializers, so only the untyped base List is stored. Cast&lt;T&gt;
        /// throws at once if the base list is null and, during enumeration, on any item that is not
        /// a T.
        /// </summary>
        [IgnoreDataMember]
        [JsonIgnore]
        public new IEnumerable<T> List
        {
            get { return base.List.Cast<T>(); }
            set { base.List = value; }
        }

		/// <summary>
		/// Yields null when the stream holds a base ListQueryResult or one closed over another T.
		/// </summary>
		public static new ListQueryResult<T> CreateFrom(byte[] byteArray)
        {
            // The base logs a failure and rethrows it.
            return ListQueryResult.CreateFrom(byteArray) as ListQueryResult<T>;
        }

		public static new ListQueryResult<T> CreateFrom(string jsonString)
		{
            try
            {
				// The JSON is read as the untyped base and then copied into a new typed instance;
				// a failure in that read is logged by the base and logged again here.
				return new ListQueryResult<T>(ListQueryResult.CreateFrom(jsonString));
            }
            catch(Exception ex)
            {
                _logger.Error(ex, "FAILED de-serializing from JSON string!");
                throw;
            }
		}

        public ListQueryResult()
        {
            // Records T so that a serialized result still names its element type.
            Type = typeof(T);
        }

        public ListQueryResult(IListQueryResult result) 
        {
            // Copies each value, Type included, so Type may differ from T; the list reference is
            // shared rather than duplicated.
            CurrentRecord = result.CurrentRecord;
            Index = result.Index;
            Oid = result.Oid;
            CountRecords = result.CountRecords;
            Success = result.Success;
            Table = result.Table;
            Value = result.Value;
            Type = result.Type;
            base.List = result.List;
        }
	}

    [Serializable]
    [DataContract]
    public class ListQueryResult : IListQueryResult
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(ListQueryResult));

        internal sealed class ModelTypeBinder : SerializationBinder
        {
            public override Type BindToType(string assemblyName, string typeName)
            {
                // Rebuilds an assembly-qualified name, e.g. "System.Int32" with "mscorlib" becomes
                // "System.Int32, mscorlib"; throwOnError makes an unresolvable name throw instead
                // of returning null.
                var type = Type.GetType(string.IsNullOrEmpty(assemblyName) ? typeName : typeName + ", " + assemblyName, true);
                if (!IsAllowed(type))
                    throw new SerializationException("Type is not permitted: " + typeName);
                return type;
            }

            private static bool IsAllowed(Type type)
            {
                // Arrays are judged by their element type, so Guid[] passes.
                if (type.IsArray)
                    return IsAllowed(type.GetElementType());
                // A closed generic passes only if its definition and every argument pass.
                // List<Guid> does, but Dictionary<string, object> does not, because object lies in
                // the System namespace and implements no interface.
                if (type.IsGenericType && !type.IsGenericTypeDefinition)
                    return IsAllowed(type.GetGenericTypeDefinition()) && type.GetGenericArguments().All(IsAllowed);
                // Nullable<> matches the definition reached through the generic branch, so
                // Nullable<int> passes. UnitySerializationHolder is what BinaryFormatter writes
                // for Type values such as the Type property. The interface test admits any type
                // that implements an interface from the assembly declaring IOrgDataIdentification.
                return type.IsPrimitive || type.IsEnum || type == typeof(string) || type == typeof(decimal)
                    || type == typeof(DateTime) || type == typeof(DateTimeOffset) || type == typeof(TimeSpan)
                    || type == typeof(Guid) || type == typeof(Nullable<>)
                    || type.FullName == "System.UnitySerializationHolder"
                    || type.Assembly == typeof(ListQueryResult).Assembly
                    || type.GetInterfaces().Any(i => i.Assembly == typeof(IOrgDataIdentification).Assembly)
                    || (type.Assembly == typeof(object).Assembly && (type.Namespace == "System.Collections.Generic"
                        || type.Namespace == "System.Collections.ObjectModel" || type.Namespace == "System.Globalization"));
            }
        }

        [DataMember]
        public int CurrentRecord { get; set; }
        [DataMember]
        public string Index { get; set; }
        [DataMember]
        public string Oid { get; set; }
        [DataMember]
        public int CountRecords { get; set; }
		[DataMember]
		public bool Success { get; set; }
        [DataMember]
        public string Table { get; set; }
        [DataMember]
        public string Value { get; set; }
        /// <summary>
        /// Untyped, so one class can carry any entity list; with TypeNameHandling.Objects each item
        /// carries its own $type in the JSON.
        /// </summary>
        [DataMember]
        public IEnumerable List { get; set; }
        [DataMember]
        public Type Type { get; protected set; }
		
				public static ListQueryResult CreateFrom(byte[] byteArray)
        {
            try
            {
                var formatter = new BinaryFormatter();
                formatter.Binder = new ModelTypeBinder();
                using (var stream = new MemoryStream(byteArray))
                    return formatter.Deserialize(stream) as ListQueryResult;
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED de-serializing from byte array string!");
                throw;
            }
        }

		public static ListQueryResult CreateFrom(string jsonString)
        {
            try
            {
                // Reads the $type entries and sends each one through ModelTypeBinder, so only
                // allow-listed types are created.
                var serializerSettings = new JsonSerializerSettings { TypeNameHandling = TypeNameHandling.Objects, Binder = new ModelTypeBinder() };
                return JsonConvert.DeserializeObject<ListQueryResult>(jsonString, serializerSettings);
            }
            catch(Exception ex)
            {
                _logger.Error(ex, "FAILED de-serializing from JSON string!");
                throw;
            }
        }

		public byte[] ToBinaryArray()
        {
            try
            {
                var formatter = new BinaryFormatter();
                using (var stream = new MemoryStream())
                {
                    formatter.Serialize(stream, this);
                    return stream.ToArray();
                }
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED serializing to binary array!");
                throw;
            }
        }

        public string ToJson()
        {
            try
            {
                // Writes the Objects-level type names that CreateFrom(string) expects, which lets
                // the list items come back as their concrete types.
                var serializerSettings = new JsonSerializerSettings { TypeNameHandling = TypeNameHandling.Objects };
                return JsonConvert.SerializeObject(this, serializerSettings);
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED serializing to JSON string!");
                throw;
            }
        }
    }
}

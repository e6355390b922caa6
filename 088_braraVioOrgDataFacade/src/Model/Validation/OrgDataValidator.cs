/*
 * Describes a single validation rule for a member (its validation type and mode, value type,
 * length, format or expression, and an error message or key) and converts it to and from binary
 * and JSON. Besides the standard serializers, SerializeToJson writes the object by reflection,
 * taking whichever properties carry DataMember rather than a fixed list. Conversion failures are
 * logged and rethrown.
 */
namespace braraVio.OrgDataFacade.Model.Validation
{
	using System;
	using System.IO;
    using System.Linq;
    using System.Reflection;
    using System.Runtime.Serialization;
	using System.Runtime.Serialization.Formatters.Binary;
	using Common.Diagnostics;
    using log4net;
    using Newtonsoft.Json;
	using Public.Model;
	using Public.Model.Validation;
	
	[Serializable]
	[DataContract]
	[KnownType(typeof(ValidationMode))]
	[KnownType(typeof(ValidationType))]
	[KnownType(typeof(OrgDataValueTypes))]
	public partial class OrgDataValidator : IOrgDataValidator
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(OrgDataValidator));

        [DataMember]
        public bool BoolValue { get; set; }
        /// <summary>
        /// Excluded from the data contract, so Json.NET leaves it out of ToJson for this
        /// DataContract class and SerializeToJson skips it; BinaryFormatter still stores it,
        /// because it serializes fields.
        /// </summary>
        [IgnoreDataMember]
		public System.Globalization.CultureInfo Culture { get; set; }
		[DataMember]
		public string ErrorMessage { get; set; }
		[DataMember]
		public int ErrorMessageKey { get; set; }
		[DataMember]
		public string Expression { get; set; }
		[DataMember]
		public string Format { get; set; }
		[DataMember]
		public bool IsDateTime { get; set; }
		[DataMember]
		public int Length { get; set; }
		[DataMember]
		public string MemberName { get; set; }
		[IgnoreDataMember]
		public string Operation { get; set; }
		[DataMember]
		public ValidationMode ValidationMode { get; set; }
		[DataMember]
		public ValidationType ValidationType { get; set; }
		[DataMember]
		public OrgDataValueTypes ValueType { get; set; }

        public static OrgDataValidator CreateFrom(string jsonString)
        {
            try
            {
                return JsonConvert.DeserializeObject<OrgDataValidator>(jsonString);
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED de-serializing from json string!");
                throw;
            }
        }

        public static OrgDataValidator CreateFrom(byte[] array)
        {
            try
            {
                // The binder limits the readable types; a stream whose root is another type yields
                // null from the as cast rather than an exception.
                var formatter = new BinaryFormatter { Binder = new ListQueryResult.ModelTypeBinder() };
                using (var stream = new MemoryStream(array))
                    return formatter.Deserialize(stream) as OrgDataValidator;
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED de-serializing from json string!");
                throw;
            }
        }

        public void SerializeToJson(JsonTextWriter writer)
        {
            // Checked before anything is written, so a null writer never leaves a half-written
            // object behind.
            Guard.ArgumentNotNull(writer, nameof(JsonTextWriter));
            writer.WriteStartObject();
            // Only public properties carrying DataMemberAttribute are written, under their CLR
            // names. Reflection does not guarantee property order, so the field order in the
            // output may vary, e.g. {"BoolValue":false,"ErrorMessage":null,...}.
            foreach (var p in GetType().GetProperties().Where(
                p => p.CustomAttributes.FirstOrDefault(c => c.AttributeType == typeof(DataMemberAttribute)) != null)
            )
            {
                var v = p.GetValue(this);
                writer.WritePropertyName(p.Name);
                // WriteValue(object) writes the raw value with no nested serializer, so each
                // property must be of a type the writer accepts directly.
                writer.WriteValue(v);
            }
            writer.WriteEndObject();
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
            catch(Exception ex)
            {
                _logger.Error(ex, "FAILED serializing to binary array!");
                throw;
            }
        }

        public string ToJson()
        {
            try
            {
                return JsonConvert.SerializeObject(this);
            }
            catch(Exception ex)
            {
                _logger.Error(ex, "FAILED serializing to JSON!");
                throw;
            }
        }

		public override string ToString()
		{
            return $"{GetType().Name}: {MemberName} [{ValidationType}]";
		}
    }
}

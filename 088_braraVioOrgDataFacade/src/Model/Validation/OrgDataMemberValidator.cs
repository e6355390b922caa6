/*
 * Holds the validation rules for one field (its name, mapped name, culture and a list of field
 * validators) and converts itself to and from binary and JSON. The Validators list is read through
 * ValidatorListConverter, which turns the JSON entries into OrgDataValidator instances, so the
 * JSON needs no type names. Every conversion logs a failure and rethrows the original exception.
 */
namespace braraVio.OrgDataFacade.Model.Validation
{
    using System;
	using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Globalization;
	using System.IO;
    using System.Runtime.Serialization;
	using System.Runtime.Serialization.Formatters.Binary;
	using Common.Diagnostics;
	using log4net;
	using Newtonsoft.Json;
	using Public.Model.Validation;
	
	[Serializable]
	[DataContract]
	public class OrgDataMemberValidator : IOrgDataMemberValidator
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(OrgDataMemberValidator));
        private ICollection<IOrgDataValidator> _validators;
        [DataMember]
		public CultureInfo Culture { get; set; }
		[DataMember]
		public string Fieldname { get; set; }
		[DataMember]
		public string MappedFieldname { get; set; }
		[DataMember]
		[JsonConverter(typeof(ValidatorListConverter))]
		public ICollection<IOrgDataValidator> Validators
		{
			// Created on first read and created again if null was assigned, so the getter never
			// returns null; ToString relies on this when it reads Count.
			get { return _validators ?? (_validators = new Collection<IOrgDataValidator>()); }
			set { _validators = value; }
		}

        public static IOrgDataMemberValidator CreateFrom(byte[] array)
        {
            try
            {
                // The binder rejects any type outside its allow-list while reading; a payload
                // whose root is not a member validator yields null through the as cast.
                var formatter = new BinaryFormatter { Binder = new Public.Model.ListQueryResult.ModelTypeBinder() };
                using (var stream = new MemoryStream(array))
                    return formatter.Deserialize(stream) as IOrgDataMemberValidator;
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED de-serializing from binary array!");
                throw;
            }
        }

        public static IOrgDataMemberValidator CreateFrom(string jsonString)
        {
            try
            {
                // No $type metadata is read; the concrete validator types come from the converter
                // on Validators instead.
                var serializerSettings = new JsonSerializerSettings { TypeNameHandling = TypeNameHandling.None };
                return JsonConvert.DeserializeObject<OrgDataMemberValidator>(jsonString, serializerSettings);
            }
            catch (Exception ex)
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
                return JsonConvert.SerializeObject(this);
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED serializing to JSON string!");
                throw;
            }
        }
		
		public override string ToString()
		{
            // Example: field Name with two validators gives "OrgDataMemberValidator: Name [2]".
            return $"{GetType().Name}: {Fieldname} [{Validators.Count}]";
		}
    }
}

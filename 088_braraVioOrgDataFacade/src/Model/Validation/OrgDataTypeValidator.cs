/*
 * Groups the member validators for one type name, together with a culture and an IsValid flag, and
 * converts itself to and from binary and JSON. When read from JSON, MemberValidatorListConverter
 * builds OrgDataMemberValidator items, and each of those builds its own OrgDataValidator list, so
 * the whole tree is restored without type names. Conversion failures are logged and rethrown.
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
    using OrgDataFacade.Public.Model;

    using Public.Model.Validation;

    [Serializable]
    [DataContract]
    [KnownType(typeof(CultureInfo))]
    public class OrgDataTypeValidator : IOrgDataTypeValidator
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(OrgDataTypeValidator));
        private ICollection<IOrgDataMemberValidator> _memberValidators;

        public OrgDataTypeValidator()
        {
            // Json.NET runs this constructor, so JSON without IsValid leaves it true;
            // BinaryFormatter does not run constructors and takes the value from the stream.
            IsValid = true;
        }

        [DataMember]
        public CultureInfo Culture { get; set; }

        [DataMember]
        public bool IsValid { get; set; }

        [DataMember]
        public string Typename { get; set; }

        [DataMember]
        [JsonConverter(typeof(MemberValidatorListConverter))]
        public ICollection<IOrgDataMemberValidator> MemberValidators
        {
            // Created on first read and created again after a null assignment, so callers and
            // ToString can always use Count.
            get { return _memberValidators ?? (_memberValidators = new Collection<IOrgDataMemberValidator>()); }
            set { _memberValidators = value; }
        }

        public static IOrgDataTypeValidator CreateFrom(byte[] array)
        {
            // Created before the try block, so only deserialization errors reach the log; the
            // binder limits which types may appear in the stream.
            var formatter = new BinaryFormatter { Binder = new ListQueryResult.ModelTypeBinder() };

            try
            {
                using (var stream = new MemoryStream(array))
                    return formatter.Deserialize(stream) as IOrgDataTypeValidator;
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED de-serializing from JSON string!");
                throw;
            }
        }

        public static IOrgDataTypeValidator CreateFrom(string jsonString)
        {
            try
            {
                return JsonConvert.DeserializeObject<OrgDataTypeValidator>(jsonString);
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED de-serializing from JSON string!");
                throw;
            }
        }

        /// <summary>
        /// Returns this same instance; neither T nor fieldnames changes the result.
        /// </summary>
        public IOrgDataTypeValidator GetRequiredValidators<T>(IEnumerable<string> fieldnames)
            where T : IOrgDataIdentification
        {
            return this;
        }

        public byte[] ToBinaryArray()
        {
            // Writes without a binder; the allow-list applies only when the data is read back
            // through CreateFrom.
            var formatter = new BinaryFormatter();

            try
            {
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
            // Example: Typename Person with two member validators and culture de-DE gives
            // "OrgDataTypeValidator: Person [2|de-DE]"; a null Culture leaves the part after the
            // bar empty.
            return $"{GetType().Name}: {Typename} [{MemberValidators.Count}|{Culture?.Name}]";
        }
    }
}

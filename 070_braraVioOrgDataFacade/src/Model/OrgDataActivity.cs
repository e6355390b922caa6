/*
 * Maps a record of the table named Aktivitaeten to a serializable object and supplies the per-type
 * metadata that the OrgDataCommon overrides ask for. Field names and mandatory-field names are
 * collected once by reflection over the [DataMember] and [Required] properties. Mapped properties
 * and relations are built on first access and cached in static fields that all instances share.
 * Save forwards to another Save overload with a fixed list of field names. A Json.NET converter
 * for document-info collections sits alongside.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using log4net;
using Newtonsoft.Json;
using braraVio.Interop.DbServer;
using braraVio.OrgDataFacade.ComponentModel;
using braraVio.OrgDataFacade.Public.ComponentModel;
using braraVio.OrgDataFacade.Public.Model;

namespace braraVio.OrgDataFacade.Model
{
    [Serializable]
    [DataContract]
    [OrgDataTable("Aktivitaeten")]
    public class OrgDataActivity : OrgDataCommon, IOrgDataActivity
    {
        private static readonly IEnumerable<string> _fieldNames;
        private static readonly IEnumerable<string> _mandatoryFieldNames;

        /// <summary>
        /// Runs once per type. GetProperties returns public properties including inherited ones, so
        /// inherited [DataMember] properties are listed too. FieldNames and MandatoryFieldNames
        /// carry no DataMember and stay out. ToList evaluates the reflection filter once, so
        /// enumerating the list later does not repeat the filter.
        /// </summary>
        static OrgDataActivity()
        {
            var propertyInfos = typeof(OrgDataActivity).GetProperties();

            _fieldNames =
                propertyInfos.Where(pInfo => pInfo.GetCustomAttribute<DataMemberAttribute>() != null)
                    .Select(propertyInfo => propertyInfo.Name)
                    .ToList();

            _mandatoryFieldNames =
                propertyInfos.Where(
                        pInfo => pInfo.GetCustomAttribute<RequiredAttribute>() != null)
                    .Select(propertyInfo => propertyInfo.Name)
                    .ToList();
        }

        [DataMember]
        public string Absender { get; set; }

        [DataMember]
        public string AbsenderTechnisch { get; set; }

        [DataMember]
        public string AusgangsAktivitaetID { get; set; }

        [DataMember]
        public string AusgangsDokumentID { get; set; }

        [DataMember]
        public string Betreff { get; set; }

        [DataMember]
        public DateTime Datum { get; set; }

        [DataMember]
        public DateTime DatumBis { get; set; }

        /// <summary>
        /// Null until the first AddDocument call creates the backing List; the getter then hands
        /// out that same list object.
        /// </summary>
        [DataMember]
        public IEnumerable<IOrgDataDocumentInfo> Documents { get; private set; }

        /// <summary>
        /// Creates the list on first use, then casts back to IList to append, so documents keep
        /// insertion order and duplicates are kept.
        /// </summary>
        public void AddDocument(IOrgDataDocumentInfo document)
        {
            if (Documents == null)
            {
                Documents = new List<IOrgDataDocumentInfo>();
            }
            ((IList<IOrgDataDocumentInfo>)Documents).Add(document);
        }

        [DataMember]
        public bool Eingang { get; set; }

        [DataMember]
        public string Empfaenger { get; set; }

        [DataMember]
        public string EmpfaengerTechnisch { get; set; }

        [DataMember]
        public bool Erledigt { get; set; }

        [DataMember]
        public string ID { get; set; }

        [DataMember]
        public string Memo { get; set; }

        [DataMember]
        public string Prioritaet { get; set; }

        [DataMember]
        public string Referenz { get; set; }

        [DataMember]
        public DateTime ReferenzDatum { get; set; }

        [DataMember]
        public string Typ { get; set; }

        [DataMember]
        public string Verantwortlich { get; set; }

        [DataMember]
        public DateTime VorAlarm { get; set; }

        [DataMember]
        public string VorgangID { get; set; }

        [IgnoreDataMember]
        public override IEnumerable<string> FieldNames => _fieldNames;

        [IgnoreDataMember]
        public override IEnumerable<string> MandatoryFieldNames => _mandatoryFieldNames;

        private static IDictionary<string, PropertyInfo> _mappedProperties;
        /// <summary>
        /// Filled by GetMappedProperties&lt;OrgDataActivity&gt;() on first read and then reused by
        /// every instance.
        /// </summary>
        protected override IDictionary<string, PropertyInfo> MappedProperties => _mappedProperties ?? (_mappedProperties = GetMappedProperties<OrgDataActivity>());

        private static IDictionary<string, OrgDataParserReferenceAttribute> _mappedParserRelations;
        private static IDictionary<string, OrgDataReferenceAttribute> _mappedRelations;
        /// <summary>
        /// The first read of either relation map fills both static dictionaries in one
        /// CreateMappedRelations call through out parameters, so later reads of either property
        /// reuse them.
        /// </summary>
        protected override IDictionary<string, OrgDataParserReferenceAttribute> MappedParserRelations
        {
            get
            {
                if (_mappedParserRelations == null)
                {
                    CreateMappedRelations<OrgDataActivity>(out _mappedRelations, out _mappedParserRelations);
                }
                return _mappedParserRelations;
            }
        }

        protected override IDictionary<string, OrgDataReferenceAttribute> MappedRelations
        {
            get
            {
                if (_mappedRelations == null)
                {
                    CreateMappedRelations<OrgDataActivity>(out _mappedRelations, out _mappedParserRelations);
                }
                // If CreateMappedRelations left _mappedRelations null,
                // GetMappedRelations<OrgDataActivity>() fills it as a second source.
                return _mappedRelations ?? (_mappedRelations = GetMappedRelations<OrgDataActivity>());
            }
        }

        /// <summary>
        /// Passes only _updateFieldNames, so ID and VorgangID, although they are data members, are
        /// not among the names handed to the update.
        /// </summary>
        public override IDataOperationResult Save<T>(Database database, Table table, DataOperationResult result)
        {
            return Save<T>(database, table, _updateFieldNames, result);
        }

        /// <summary>
        /// Every data member of this class except ID and VorgangID, with Documents included.
        /// </summary>
        private static readonly string[] _updateFieldNames =
        {
            "Absender", "AbsenderTechnisch", "AusgangsAktivitaetID",
            "AusgangsDokumentID", "Betreff", "Datum", "DatumBis",
            "Eingang", "Empfaenger", "EmpfaengerTechnisch",
            "Erledigt", "Memo", "Prioritaet", "Referenz", "ReferenzDatum",
            "Typ", "Verantwortlich", "VorAlarm", "Documents"
        };
    }

    /// <summary>
    /// Reading deserializes the current JSON token as an IOrgDataDocumentInfo array; writing hands
    /// the value back to the serializer unchanged.
    /// </summary>
    public class OrgDataDocumentsInfoConverter : JsonConverter
    {
        /// <summary>
        /// Returns true for every type. A converter attached through JsonConverterAttribute is used
        /// without this check, while one added to a serializer's Converters list would claim every
        /// value.
        /// </summary>
        public override bool CanConvert(Type objectType)
        {
            return true;
        }

        /// <summary>
        /// Creating elements of an interface type requires type information in the JSON or a
        /// further converter for IOrgDataDocumentInfo; the result is an array, not a List.
        /// </summary>
        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            return serializer.Deserialize<IOrgDataDocumentInfo[]>(reader);
        }

        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            serializer.Serialize(writer, value);
        }
    }
}

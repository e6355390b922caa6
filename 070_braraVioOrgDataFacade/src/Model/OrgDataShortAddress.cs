#region Using Directives

using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using log4net;
using braraVio.Common;
using braraVio.Common.Cache;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions.Core;
using braraVio.Common.Interop;
using braraVio.Interop.DbServer;
using braraVio.OrgDataFacade.ComponentModel;
using braraVio.OrgDataFacade.Properties;
using braraVio.OrgDataFacade.Public.ComponentModel;
using braraVio.OrgDataFacade.Public.Model;

#endregion Using Directives

namespace braraVio.OrgDataFacade.Model
{
    /// <summary>
    /// Model of a short address row in the "Adressen" table. Per-type metadata (field names,
    /// mandatory names, mapped properties and relations) is held in static fields, so every
    /// instance shares it.
    /// </summary>
    [Serializable]
    [DataContract]
    [OrgDataTable("Adressen")]
    [Table("Adressen")]
    public class OrgDataShortAddress : OrgDataCommon, IOrgDataShortAddress
    {
        #region Fields

        /// <summary>
        /// One logger shared by all instances of this type.
        /// </summary>
        private static readonly ILog _logger = LogManager.GetLogger(typeof(OrgDataShortAddress));

        /// <summary>
        /// Names of every public property carrying [DataMember], filled once by the static
        /// constructor.
        /// </summary>
        private static readonly IEnumerable<string> _fieldNames;

        /// <summary>
        /// Names of every public property carrying [Required]; with the current properties this
        /// holds only "Name".
        /// </summary>
        private static readonly IEnumerable<string> _mandatoryFieldNames;

        /// <summary>
        /// Built lazily on first access by MappedProperties.
        /// </summary>
        private static IDictionary<string, PropertyInfo> _mappedProperties;

        /// <summary>
        /// Filled together with _mappedRelations by CreateMappedRelations, whichever getter runs
        /// first.
        /// </summary>
        private static IDictionary<string, OrgDataParserReferenceAttribute> _mappedParserRelations;

        private static IDictionary<string, OrgDataReferenceAttribute> _mappedRelations;

        /// <summary>
        /// Columns written by Save. A property missing here, such as Memo, Titel or LandFull, is
        /// not passed to the base Save even though it is a data member.
        /// </summary>
        private static readonly string[] _updateFieldNames =
         { "An", "Anrede", "Vorname", "Name", "Zusatz", "Strasse", "Plz", "Ort", "Land", "Kurzname", "Sperrvermerk", "Referenz", "Telefon1", "Telefax", "EMail" };

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Reflection runs once per AppDomain. Adding [DataMember] or [Required] to a property
        /// changes FieldNames or MandatoryFieldNames without further code.
        /// </summary>
        static OrgDataShortAddress()
        {
            var properties = typeof(OrgDataShortAddress).GetProperties();

            _fieldNames = properties.Where(pInfo => pInfo.GetCustomAttribute<DataMemberAttribute>() != null).Select(propertyInfo => propertyInfo.Name).ToList();
            _mandatoryFieldNames = properties.Where(pInfo => pInfo.GetCustomAttribute<RequiredAttribute>() != null).Select(propertyInfo => propertyInfo.Name).ToList();
        }

        #endregion Constructors

        #region Properties

        /// <summary>
        /// Gets or sets the salutation.
        /// </summary>
        [DataMember]
        public string An { get; set; }

        /// <summary>
        /// Gets or sets the Anrede property.
        /// </summary>
        [DataMember]
        public string Anrede { get; set; }

        /// <summary>
        /// Gets or sets the EMail property.
        /// </summary>
        [DataMember]
        public string EMail { get; set; }

        /// <summary>
        /// Gets the field names.
        /// </summary>
        [IgnoreDataMember]
        public override IEnumerable<string> FieldNames
        {
            get { return _fieldNames; }
        }

        /// <summary>
        /// Gets a list of mandatory field names.
        /// </summary>
        /// <value>
        /// The mandatory field names.
        /// </value>
        [IgnoreDataMember]
        public override IEnumerable<string> MandatoryFieldNames
        {
            get { return _mandatoryFieldNames; }
        }

        /// <summary>
        /// Gets or sets the kurzname property.
        /// </summary>
        [DataMember]
        public string Kurzname { get; set; }

        /// <summary>
        /// Gets or sets the Land property.
        /// </summary>
        [DataMember]
        public string Land { get; set; }

        /// <summary>
        /// Gets or sets the full country.
        /// </summary>
        [DataMember]
        [OrgDataReference(Tablename = "Laender", FieldName = "NameDe", SearchFieldName = "Iso_2", KeyProperty = "Land", IsPersistedVariable = false)]
        public string LandFull { get; set; }

        /// <summary>
        /// Gets the mapped properties.
        /// </summary>
        /// <value>
        /// The mapped properties.
        /// </value>
        protected override IDictionary<string, PropertyInfo> MappedProperties
        {
            // Lazy initialisation without a lock. Two threads arriving together may each build the
            // map, and the last assignment wins.
            get { return _mappedProperties ?? (_mappedProperties = GetMappedProperties<OrgDataShortAddress>()); }
        }

        /// <summary>
        /// Gets the mapped parser relations.
        /// </summary>
        /// <value>
        /// The mapped parser relations.
        /// </value>
        protected override IDictionary<string, OrgDataParserReferenceAttribute> MappedParserRelations
        {
            get
            {
                // Both relation maps come from one call, so reading either getter first fills the
                // other as well.
                if (_mappedParserRelations == null) { CreateMappedRelations<OrgDataShortAddress>(out _mappedRelations, out _mappedParserRelations); }

                return _mappedParserRelations;
            }
        }

        /// <summary>
        /// Gets the mapped relations.
        /// </summary>
        /// <value>
        /// The mapped relations.
        /// </value>
        protected override IDictionary<string, OrgDataReferenceAttribute> MappedRelations
        {
            get
            {
                if (_mappedRelations == null) { CreateMappedRelations<OrgDataShortAddress>(out _mappedRelations, out _mappedParserRelations); }

                // The fallback to GetMappedRelations only runs if CreateMappedRelations left
                // _mappedRelations null.
                return _mappedRelations ?? (_mappedRelations = GetMappedRelations<OrgDataShortAddress>());
            }
        }

        /// <summary>
        /// Gets or sets the Memo property.
        /// </summary>
        [DataMember]
        public string Memo { get; set; }

        /// <summary>
        /// Gets or sets the Name property.
        /// </summary>
        [DataMember]
        [MinLength(1)]
        [Required]
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the Ort property.
        /// </summary>
        [DataMember]
        public string Ort { get; set; }

        /// <summary>
        /// Gets or sets the Referenz property.
        /// </summary>
        [DataMember]
        public string Referenz { get; set; }

        /// <summary>
        /// Gets or sets the Sperrvermerk property.
        /// </summary>
        [DataMember]
        public string Sperrvermerk { get; set; }

        /// <summary>
        /// Gets or sets the Strasse property.
        /// </summary>
        [DataMember]
        public string Strasse { get; set; }

        /// <summary>
        /// Gets or sets the Telefax property.
        /// </summary>
        [DataMember]
        public string Telefax { get; set; }

        /// <summary>
        /// Gets or sets the Telefon1 property.
        /// </summary>
        [DataMember]
        public string Telefon1 { get; set; }

        /// <summary>
        /// Gets or sets the Titel property.
        /// </summary>
        [DataMember]
        public string Titel { get; set; }

        /// <summary>
        /// Gets or sets the Vorname property.
        /// </summary>
        [DataMember]
        public string Vorname { get; set; }

        /// <summary>
        /// Gets or sets the plz property.
        /// </summary>
        [DataMember]
        [OrgDbFieldName("PLZ")]
        public string Plz { get; set; }

        /// <summary>
        /// Gets or sets the Zusatz property.
        /// </summary>
        [DataMember]
        public string Zusatz { get; set; }

        #endregion Properties

        #region OrgDataDatabase Methods

        /// <summary>
        /// Saves a short address instance to the database.
        /// </summary>
        /// <param name="database">
        /// The database reference to write to.
        /// </param>
        /// <param name="table">
        /// No Table available here
        /// </param>
        /// <param name="result">
        /// The result of the operation.
        /// </param>
        public override IDataOperationResult Save<T>(Database database, Table table, DataOperationResult result)
        {
            // Hands the fixed column list to the base Save so that only those columns are written.
            return base.Save<T>(database, table, _updateFieldNames, result);
        }

        #endregion OrgDataDatabase Methods

        #region Object Overrides

        /// <summary>
        /// Returns a String that represents this instance.
        /// </summary>
        /// <returns>
        /// A <see cref="System.String"/> that represents this instance.
        /// </returns>
        public override string ToString()
        {
            // Example output: "OrgDataShortAddress: Miller|MIL|<Oid>".
            return $"OrgDataShortAddress: {Name}|{Kurzname}|{Oid}";
        }

        #endregion Object Overrides
    }
}

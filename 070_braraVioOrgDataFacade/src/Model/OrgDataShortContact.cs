#region Using Directives

using braraVio.OrgDataFacade.ComponentModel;
using braraVio.OrgDataFacade.Public.ComponentModel;
using braraVio.OrgDataFacade.Public.Model;
using System.Reflection;
using System.Runtime.Serialization;
using System.Collections.Generic;
using braraVio.OrgDataFacade.Properties;
using System.Linq;
using System;
using System.ComponentModel.DataAnnotations;
using log4net;
using braraVio.Common;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Common.Interop;
using braraVio.Interop.DbServer;

#endregion Using Directives

namespace braraVio.OrgDataFacade.Model
{
    /// <summary>
    /// Short contact row in the "Ansprechpartner" table. Unlike OrgDataShortAddress, all metadata
    /// is built eagerly in the static constructor, so the getters need no null checks.
    /// </summary>
    [Serializable]
    [OrgDataTable("Ansprechpartner")]
    public class OrgDataShortContact : OrgDataCommon, IOrgDataShortContact
    {
        #region Static Fields
        
        private static readonly IEnumerable<string> _fieldNames;

        private static readonly IEnumerable<string> _mandatoryFieldNames;

        /// <summary>
        /// Readonly; set only in the static constructor.
        /// </summary>
        private static readonly IDictionary<string, PropertyInfo> _mappedProperties;

        private static readonly IDictionary<string, OrgDataParserReferenceAttribute> _mappedParserRelations;

        private static readonly IDictionary<string, OrgDataReferenceAttribute> _mappedRelations;

        /// <summary>
        /// Columns written by Save. AdressID is not listed, so a save does not rewrite the link to
        /// the address.
        /// </summary>
        private static readonly string[] _updateFieldNames =
         {
             "Abteilung", 
             "EMail", 
             "Telefax", 
             "Vorname",
             "Funktion", 
             "Name", 
             "Telefon",
             "TelefonIp",
             "TelefonPrivat",
             "Frauherr"
         };

        #endregion Static Fields

        #region Constructors

        /// <summary>
        /// The type declares no [DataMember] properties, so _fieldNames stays empty unless one is
        /// added. _mandatoryFieldNames holds only "Name".
        /// </summary>
        static OrgDataShortContact()
        {
            var properties = typeof(OrgDataShortContact).GetProperties();

            _fieldNames = properties.Where(pInfo => pInfo.GetCustomAttribute<DataMemberAttribute>() != null).Select(propertyInfo => propertyInfo.Name).ToList();
            _mandatoryFieldNames = properties.Where(pInfo => pInfo.GetCustomAttribute<RequiredAttribute>() != null).Select(propertyInfo => propertyInfo.Name).ToList();

            // Base helpers run during type initialisation; an exception here makes the whole type
            // unusable.
            _mappedProperties = GetMappedProperties<OrgDataShortContact>();
            // Fills both relation maps in one call.
            CreateMappedRelations<OrgDataShortContact>(out _mappedRelations, out _mappedParserRelations);
        }

        #endregion Constructors

        #region Properties

        /// <summary>
        /// Gets or sets the department.
        /// </summary>
        /// <value>
        /// The department.
        /// </value>
        [OrgDbFieldName("Abteilung")]
        public string Abteilung { get; set; }

        /// <summary>
        /// Gets or sets the AdressID.
        /// </summary>
        /// <value>
        /// Contains the OID of the short address.
        /// </value>
        public string AdressID { get; set; }

        /// <summary>
        /// Gets or sets the email address.
        /// </summary>
        /// <value>
        /// The email.
        /// </value>
        [OrgDbFieldName("Email")]
        public string EMail { get; set; }

        /// <summary>
        /// Gets or sets the gender symbol.
        /// </summary>
        public string Frauherr { get; set; }
        
        /// <summary>
        /// Gets or sets the function.
        /// </summary>
        /// <value>
        /// The function.
        /// </value>
        [OrgDbFieldName("Funktion")]
        public string Funktion { get; set; }

        /// <summary>
        /// Gets or sets the telefax.
        /// </summary>
        /// <value>
        /// The telefax.
        /// </value>
        [OrgDbFieldName("Telefax")]
        public string Telefax { get; set; }

        #endregion Properties
        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>
        /// The name.
        /// </value>
        [MinLength(1)]
        [Required]
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the telefon.
        /// </summary>
        /// <value>
        /// The telefon.
        /// </value>
        [OrgDbFieldName("Telefon")]
        public string Telefon { get; set; }

        /// <summary>
        /// Gets or sets the IP version of the telefon (only to be set from Softphone!).
        /// </summary>
        /// <value>
        /// The telefon.
        /// </value>
        [OrgDbFieldName("TelefonIP")]
        public string TelefonIp { get; set; }

        /// <summary>
        /// Gets or sets the home telefon.
        /// </summary>
        /// <value>
        /// The telefon home.
        /// </value>
        [OrgDbFieldName("TelefonPrivat")]
        public string TelefonPrivat { get; set; }

        /// <summary>
        /// Gets or sets the vorname.
        /// </summary>
        /// <value>
        /// The vorname.
        /// </value>
        [OrgDbFieldName("Vorname")]
        public string Vorname { get; set; }

        #region IOrgDataShortContact Implementation

        /// <summary>
        /// Gets the field names of the entity.
        /// </summary>
        /// <value>
        /// The field names.
        /// </value>
        public override IEnumerable<string> FieldNames => _fieldNames;

        /// <summary>
        /// Gets a list of mandatory field names.
        /// </summary>
        /// <value>
        /// The mandatory field names.
        /// </value>
        public override IEnumerable<string> MandatoryFieldNames => _mandatoryFieldNames;

        /// <summary>
        /// Gets the mapped properties.
        /// </summary>
        /// <value>
        /// The mapped properties.
        /// </value>
        protected override IDictionary<string, PropertyInfo> MappedProperties => _mappedProperties;

        /// <summary>
        /// Gets the mapped parser relations.
        /// </summary>
        /// <value>
        /// The mapped parser relations.
        /// </value>
        protected override IDictionary<string, OrgDataParserReferenceAttribute> MappedParserRelations => _mappedParserRelations;

        /// <summary>
        /// Gets the mapped relations.
        /// </summary>
        /// <value>
        /// The mapped relations.
        /// </value>
        protected override IDictionary<string, OrgDataReferenceAttribute> MappedRelations => _mappedRelations;

        #endregion IOrgDataShortContact Implementation

        #region Override OrgDataDatabase Methods

        /// <summary>
        /// Saves the data into the specified table in the specified database.
        /// </summary>
        /// <typeparam name="T"><see cref="IOrgDataDetailContact"/></typeparam>
        /// <param name="database">The database.</param>
        /// <param name="table">The table.</param>
        /// <param name="result">The result.</param>
        /// <returns>
        /// The operation result.
        /// </returns>
        public override IDataOperationResult Save<T>(Database database, Table table, DataOperationResult result)
        { return base.Save<T>(database, table, _updateFieldNames, result); }

        #endregion
    }
    }

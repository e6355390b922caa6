/*
 * Maps a record of the table named Adressen, named both for the OrgDb layer and for Entity
 * Framework's Table mapping. It extends OrgDataShortAddress with three parallel recipient blocks
 * plus account (IBAN, SWIFTBIC), Kreditkarten*, tax-number and Versand* properties. The static
 * constructor gathers the names of the [DataMember] and [Required] properties by reflection,
 * inherited ones included, and every instance returns these shared lists. Save passes a fixed
 * field-name list to another Save overload, and most properties declared here are not in that
 * list.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Interop.DbServer;
using braraVio.OrgDataFacade.ComponentModel;
using braraVio.OrgDataFacade.Public;
using braraVio.OrgDataFacade.Public.ComponentModel;
using braraVio.OrgDataFacade.Public.Model;

namespace braraVio.OrgDataFacade.Model
{
    [Serializable]
    [DataContract]
    [OrgDataTable("Adressen")]
    [Table("Adressen")]
    public class OrgDataAddress : OrgDataShortAddress, IOrgDataAddress
    {
        #region Properties

        private static readonly IEnumerable<string> _fieldNames;
        private static readonly IEnumerable<string> _mandatoryFieldNames;
        private static readonly ILog _logger;

        /// <summary>
        /// GetProperties includes inherited public properties, so the short-address fields count
        /// toward both lists as long as they carry the matching attribute. Each list is built once
        /// and shared.
        /// </summary>
        static OrgDataAddress()
        {
            _logger = LogManager.GetLogger(typeof(OrgDataAddress));

            var propertyInfos = typeof(OrgDataAddress).GetProperties();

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

        /// <summary>
        /// Unlike MandatoryFieldNames, this is not marked override; it returns the static list
        /// built in the static constructor.
        /// </summary>
        [IgnoreDataMember]
        public IEnumerable<string> FieldNames => _fieldNames;

        [IgnoreDataMember]
        public override IEnumerable<string> MandatoryFieldNames => _mandatoryFieldNames;

        [DataMember]
        public string Telefon2 { get; set; }

        [DataMember]
        public string EMail2 { get; set; }

        [DataMember]
        public string EMailRechnungsversand { get; set; }

        [DataMember]
        public string EMailRechnungsversandCopy { get; set; }

        [DataMember]
        public string Telefax2 { get; set; }

        [DataMember]
        public string Url { get; set; }

        [DataMember]
        public string Logo { get; set; }

        [DataMember]
        public string VersandMedium { get; set; }

        /// <summary>
        /// The Postfach*, Rechnung* and Liefer* groups repeat the same suffix set (An, Titel,
        /// Vorname, Name, Zusatz, Plz, Ort, Land, Anschrift) as three parallel blocks, each with
        /// its own Anschrift text.
        /// </summary>
        [DataMember]
        public string Postfach { get; set; }

        [DataMember]
        public string PostfachAn { get; set; }

        [DataMember]
        public string PostfachTitel { get; set; }

        [DataMember]
        public string PostfachVorname { get; set; }

        [DataMember]
        public string PostfachName { get; set; }

        [DataMember]
        public string PostfachZusatz { get; set; }

        [DataMember]
        public string PostfachPlz { get; set; }

        [DataMember]
        public string PostfachOrt { get; set; }

        [DataMember]
        public string PostfachLand { get; set; }

        [DataMember]
        public string PostfachAnschrift { get; set; }

        [DataMember]
        public string RechnungAn { get; set; }

        [DataMember]
        public string RechnungTitel { get; set; }

        [DataMember]
        public string RechnungVorname { get; set; }

        [DataMember]
        public string RechnungName { get; set; }

        [DataMember]
        public string RechnungZusatz { get; set; }

        [DataMember]
        public string RechnungPlz { get; set; }

        [DataMember]
        public string RechnungOrt { get; set; }

        [DataMember]
        public string RechnungLand { get; set; }

        [DataMember]
        public string RechnungAnschrift { get; set; }

        [DataMember]
        public string LieferAn { get; set; }

        [DataMember]
        public string LieferTitel { get; set; }

        [DataMember]
        public string LieferVorname { get; set; }

        [DataMember]
        public string LieferName { get; set; }

        [DataMember]
        public string LieferZusatz { get; set; }

        [DataMember]
        public string LieferPlz { get; set; }

        [DataMember]
        public string LieferOrt { get; set; }

        [DataMember]
        public string LieferLand { get; set; }

        [DataMember]
        public string LieferAnschrift { get; set; }

        /// <summary>
        /// Account data exists in two forms, Kontonummer/Blz and IBAN/SWIFTBIC. All of them are
        /// plain strings, with no format check in this class.
        /// </summary>
        [DataMember]
        public string Kontoinhaber { get; set; }

        [DataMember]
        public string Kontonummer { get; set; }

        [DataMember]
        public string Blz { get; set; }

        [DataMember]
        public string Bankname { get; set; }

        [DataMember]
        public string IBAN { get; set; }

        [DataMember]
        public string SWIFTBIC { get; set; }

        /// <summary>
        /// The card values are plain strings with no masking here. Because the type is
        /// [Serializable] and [DataContract], they travel with every serialized copy.
        /// </summary>
        [DataMember]
        public string KreditkartenTyp { get; set; }

        [DataMember]
        public string KreditkartenInhaber { get; set; }

        [DataMember]
        public string KreditkartenNummer { get; set; }

        [DataMember]
        public string KreditkartenGueltigkeit { get; set; }

        [DataMember]
        public string Zahlungsweise { get; set; }

        [DataMember]
        public string UStId { get; set; }

        [DataMember]
        public string HandelsregisterGericht { get; set; }

        [DataMember]
        public string HandelsregisterNummer { get; set; }

        [DataMember]
        public string SteueridentifikationsNummer { get; set; }

        [DataMember]
        public string SteuerNummer { get; set; }
      
        [DataMember]
        public string VerknuepftMitId { get; set; }

        [DataMember]
        public string VerknuepftMitArt1 { get; set; }

        [DataMember]
        public string VerknuepftMitArt2 { get; set; }

        [DataMember]
        public string DublettenAusschluss { get; set; }

        [DataMember]
        public string Anschrift { get; set; }

        /// <summary>
        /// These flags are false on a new instance until they are set.
        /// </summary>
        [DataMember]
        public bool SkontoStufe1NichtGewaehren { get; set; }

        [DataMember]
        public bool SkontoStufe2NichtGewaehren { get; set; }

        /// <summary>
        /// The three VersandPer* flags are independent booleans, and nothing here keeps them
        /// consistent with the VersandMedium string.
        /// </summary>
        [DataMember]
        public bool VersandPerEMail { get; set; }

        [DataMember]
        public bool VersandPerFax { get; set; }

        [DataMember]
        public bool VersandPerBrief { get; set; }

        #endregion

        #region Methods

        /// <summary>
        /// Only the names in _updateFieldNames are passed on. For example, a changed IBAN or
        /// LieferOrt is not among them, while a changed EMail2 is.
        /// </summary>
        public override IDataOperationResult Save<T>(Database database, Table table, DataOperationResult result)
        {
            return Save<T>(database, table, _updateFieldNames, result);
        }

        #endregion

        #region Fields

        /// <summary>
        /// Only EMail2, Telefon2 and Telefax2 are declared in this class; the other names are not
        /// properties declared here.
        /// </summary>
        private static readonly string[] _updateFieldNames =
        {
            "An", "Titel", "Anrede", "Vorname", "Name", "Zusatz",
            "Strasse", "Plz", "Ort", "Land", "Kurzname",
            "Sperrvermerk", "Referenz",
            "Telefon1", "Telefax", "EMail", "EMail2",
            "Telefon2", "Telefax2"
        };

        #endregion
    }
}

/// <summary>
/// A constant class containing braraVio field names.
/// </summary>
// ReSharper disable InconsistentNaming
namespace braraVio.Outlook.Synchronisation.Shared.Constants.BraraVio
{
    /// <summary>
    /// Field names for braraVio.
    /// </summary>
    public class OrgFieldName
    {
        /// <summary>
        /// Hidden ID mostly used for synchronisation.
        /// </summary>
        public const string Id = "ID";

        /// <summary>
        /// Unique OID mostly used for synchronisation.
        /// </summary>
        public const string Oid = "__Org_RecordOID";

        /// <summary>
        /// Time stamp of last modification mostly used for synchronisation.
        /// </summary>
        public const string ModifiedOn = "ModifiziertAm";

        /// <summary>
        /// Foreign key of a ContactPerson entity.
        /// </summary>
        public const string AddressId = "AdressID";

        /// <summary>
        /// Foreign key of a Feature entity.
        /// </summary>
        public const string ContactPersonId = "AnsprechpartnerID";

        /// <summary>
        /// A database feature.
        /// </summary>
        public const string Feature = "Merkmal";

        /// <summary>
        /// A database feature's value.
        /// </summary>
        public const string FeatureValue = "Wert";

        /// <summary>
        /// A database feature's group.
        /// </summary>
        public const string FeatureGroup = "Gruppe";

        /// <summary>
        /// The gender of a persona.
        /// </summary>
        public const string WomanMan = "Frauherr";

        /// <summary>
        /// Memo field of the activity entity.
        /// </summary>
        public const string Memo = "Memo";

        /// <summary>
        /// The URL of a braraVio address.
        /// </summary>
        public const string Url = "URL";

        /// <summary>
        /// The type of an activity.
        /// </summary>
        public const string Type = "Typ";

        /// <summary>
        /// Concatenation of the persona(s) participating in the activity.
        /// </summary>
        public const string Participant = "Empfaenger";

        /// <summary>
        /// Activity's end date.
        /// </summary>
        public const string DateTo = "DatumBis";

        /// <summary>
        /// Activity's start date.
        /// </summary>
        public const string Date = "Datum";
    }
}

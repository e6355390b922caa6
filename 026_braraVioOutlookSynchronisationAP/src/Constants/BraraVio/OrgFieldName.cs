/*
 * Column names of the CRM tables, used literally in expressions and record access. The German
 * spellings, and the umlaut in GültigVom and GültigBis, must stay exactly as written.
 */
namespace braraVio.Outlook.Synchronisation.API.Constants.BraraVio
{
    public class OrgFieldName
    {
        public const string Id               = "ID";
        /// <summary>
        /// The record's object identifier, separate from the ID field above.
        /// </summary>
        public const string Oid              = "__Org_RecordOID";
        public const string ModifiedOn       = "ModifiziertAm";
        public const string AddressId        = "AdressID";
        public const string ContactPersonId  = "AnsprechpartnerID";
        public const string Feature          = "Merkmal";
        public const string FeatureValue     = "Wert";
        public const string FeatureGroup     = "Gruppe";
        public const string FeatureValidFrom = "GültigVom";
        public const string FeatureValidUntil= "GültigBis";
        public const string WomanMan         = "Frauherr";
        public const string Memo             = "Memo";
        public const string Url              = "URL";
        public const string Type             = "Typ";
        public const string Participant      = "Empfaenger";
        /// <summary>
        /// DatumBis and Datum are the end and start fields that OrgExpression.ActivityDate
        /// compares.
        /// </summary>
        public const string DateTo           = "DatumBis";
        public const string Date             = "Datum";
    }
}

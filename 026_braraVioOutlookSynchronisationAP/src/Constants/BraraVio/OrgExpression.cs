/*
 * Format templates for CRM filter expressions: {0} takes the table, and the later placeholders
 * take feature names, field names and values.
 */
namespace braraVio.Outlook.Synchronisation.API.Constants.BraraVio
{
    public class OrgExpression
    {
        public const string FeatureConstraint          = " ({0}->Merkmal=\"{1}\" OR {0}->Merkmal=\"{2}\") AND {0}->Wert=\"{3}\"";
        public const string FeatureParentConstraint    = " {0}->Merkmal=\"{1}\" AND {0}->{2}=\"{3}\"";
        public const string UniquelyIdentifies         = " {0}->{1}=\"{2}\"";
        /// <summary>
        /// Both dates go in as dd.MM.yyyy; when DatumBis is zero, Datum is used as the end date
        /// instead.
        /// </summary>
        public const string ActivityDate               = " AND {0}->Datum>StringToDate(\"{1}\",\"dd.MM.yyyy\") AND Iif(DateToDouble({0}->DatumBis)=0,{0}->Datum,{0}->DatumBis)<StringToDate(\"{2}\",\"dd.MM.yyyy\")";
    }
}

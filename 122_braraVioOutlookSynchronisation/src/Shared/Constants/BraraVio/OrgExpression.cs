/// <summary>
/// A constant class contaning string expressions.
/// </summary>
// ReSharper disable InconsistentNaming
namespace braraVio.Outlook.Synchronisation.Shared.Constants.BraraVio
{
    /// <summary>
    /// Expressions for braraVio.
    /// </summary>
    public class OrgExpression
    {

        /// <summary>
        /// Use to get the value of a feature, and compare the values of the synchronized record.
        /// </summary>
        public const string FeatureValueAnd = " {0}->Merkmal=\"{1}\" and {0}->Wert=\"{2}\"";

        /// <summary>
        /// Use to get the feature based on its parent feature value.
        /// </summary>
        public const string FeatureParentAnd = " {0}->Merkmal=\"OutlookFavorit\" and {0}->{1}=\"{2}\"";


        /// <summary>
        /// Use to uniquely identify a record in the database.
        /// </summary>
        public const string UniquelyIdentifies = " {0}->{1}=\"{2}\"";

        /// <summary>
        /// Use to get activities that belong the concerned favorite address marked for sync.
        /// </summary>
        public const string ActivityDate = " AND " +
                                           "Aktivitaeten->Datum>StringToDate(\"{0}\",\"dd.MM.yyyy\")" +
                                           " AND " +
                                           "Iif(DateToDouble(Aktivitaeten->DatumBis)=0,Aktivitaeten->Datum,Aktivitaeten->DatumBis)<StringToDate(\"{1}\",\"dd.MM.yyyy\")";
    }
}

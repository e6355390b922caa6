/// <summary>
/// A constant class contaning braraVio table names.
/// </summary>
// ReSharper disable InconsistentNaming
namespace braraVio.Outlook.Synchronisation.Shared.Constants.BraraVio
{
    /// <summary>
    /// Table names for braraVio.
    /// </summary>
    public class OrgTableName
    {
        /// <summary>
        /// The address entity.
        /// </summary>
        public const string Address = "Adressen";

        /// <summary>
        /// The address feature entity.
        /// </summary>
        public const string AddressFeatures = "Adressmerkmale";

        /// <summary>
        /// The contact person entity.
        /// </summary>
        public const string ContactPerson = "Ansprechpartner";
        
        /// <summary>
        /// The contact person feature entity.
        /// </summary>
        public const string ContactPersonFeatures = "AnsprechpartnerMerkmale";
        
        /// <summary>
        /// The activity entity.
        /// </summary>
        public const string Appointment = "Aktivitaeten";
    }
}

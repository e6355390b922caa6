/// <summary>
/// A constant class containing braraVio feature values.
/// </summary>
// ReSharper disable InconsistentNaming
namespace braraVio.Outlook.Synchronisation.Shared.Constants.BraraVio
{
    /// <summary>
    /// Feature values for braraVio representing special features.
    /// </summary>
    public class OrgFeatureValue
    {
        /// <summary>
        /// The user defined feature value of a braraVio address.
        /// </summary>
        public const string OlFavorite = "OutlookFavorit";
    }
}

/*
 * Merkmal values that mark Outlook favourites, as matched in the CRM's feature tables.
 */
namespace braraVio.Outlook.Synchronisation.API.Constants.BraraVio
{
    public class OrgFeatureValue
    {
        public const string OlFavorite    = "OutlookFavorit";
        public const string OlFavoriteNew = "OutlookFavoritNeu";
    }
}

/*
 * Names of the table properties that hold the search and import configurations.
 */
namespace braraVio.Outlook.Synchronisation.API.Constants.BraraVio
{
    public class OrgTablePropertyName
    {
        public const string Search  = "SearchConfiguration";
        public const string Import  = "ImportConfiguration";
    }
}

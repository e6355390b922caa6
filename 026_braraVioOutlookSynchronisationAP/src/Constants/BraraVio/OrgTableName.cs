/*
 * Names of the CRM tables for addresses and contact persons, each paired with a table that holds
 * its features.
 */
namespace braraVio.Outlook.Synchronisation.API.Constants.BraraVio
{
    public class OrgTableName
    {
        public const string Address = "Adressen";
        public const string AddressFeatures = "Adressmerkmale";
        public const string ContactPerson = "Ansprechpartner";
        public const string ContactPersonFeatures = "AnsprechpartnerMerkmale";
    }
}

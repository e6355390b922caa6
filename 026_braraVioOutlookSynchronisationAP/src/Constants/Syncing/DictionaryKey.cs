/*
 * Key under which the field mappings are passed in argument dictionaries.
 */
namespace braraVio.Outlook.Synchronisation.API.Constants.Syncing
{
    public class DictionaryKey
    {
        public const string FieldMappingsArg = "fieldMappings";

    }
}

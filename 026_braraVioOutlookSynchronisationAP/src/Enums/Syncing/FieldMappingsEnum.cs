/*
 * Parts of one field mapping: query, query type, target field, field type and field length.
 */
namespace braraVio.Outlook.Synchronisation.API.Enums.Syncing
{
    public enum FieldMappingsEnum
    {
        Query,
        QueryType,
        Target,
        FieldType,
        FieldLength,
    }

}

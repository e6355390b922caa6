/*
 * Field mapping members numbered implicitly from zero: Query 0 through FieldLength 4.
 */
namespace braraVio.Outlook.Synchronisation.Shared.Enums.Syncing
{
    public enum FieldMappingsEnum : int
    {
        Query,
        QueryType,
        Target,
        FieldType,
        FieldLength
    }
}

/*
 * SQL operations that return rows: a select, or a stored procedure with a result.
 */
namespace braraVio.Outlook.Synchronisation.API.Enums.Syncing
{
    public enum QuerySqlOperationType
    {
        Select,
        StoredProcedureWithResult
    }
}

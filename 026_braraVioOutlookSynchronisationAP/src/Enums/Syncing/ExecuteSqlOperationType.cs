/*
 * SQL operations that return no rows: insert, update, delete, or a stored procedure without a
 * result.
 */
namespace braraVio.Outlook.Synchronisation.API.Enums.Syncing
{
    public enum ExecuteSqlOperationType
    {
        Insert,
        Update,
        Delete,
        StoredProcedureNoResult
    }
}

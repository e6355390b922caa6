/*
 * Gives the derived repositories a settable database and current table, table lookup by name,
 * single-field get, and a set that reports its outcome as a bool.
 */
using braraVio.Interop.DbServer;

namespace braraVio.Outlook.Synchronisation.Contracts.DataAccess.Repositories.BraraVio
{
    public interface IOrgBaseRepository
    {
        Database Database { get; set; }
        Table Table { get; set; }

        object GetFieldValue(Table table, string fieldName);
        bool SetFieldValue(Table table, string fieldName, object value);
        Table GetTable(string tableName);
    }
}

/*
 * CRM-side data access for the Outlook sync. Records move as object arrays whose fields are
 * matched through string[,] field mappings, and every asynchronous call takes a cancellation
 * token.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Transformers.Arrays;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio
{
    /// <summary>
    /// Reads and writes CRM records as rows of objects (the row's third-last value is its ID).
    /// </summary>
    public interface IBraraVioRepository : IBraraVioBaseRepository
    {
        Task<T> Read<T>(IOrgTransformArray<T> transform, CancellationToken token);
        Task<object> Create(Table table, object[] args, string[,] fieldMappings, CancellationToken token);
        Task<object> Update(Table table, object[] args, string[,] fieldMappings, CancellationToken token);
        /// <summary>
        /// Delete and Find look records up through the index named ID unless another index name is
        /// passed.
        /// </summary>
        Task<object> Delete(Table table, string key, CancellationToken token, string indexName = "ID");
        Task<object> DeleteOId(Table table, string key, CancellationToken token);
        /// <summary>
        /// The nullable result allows a third outcome besides found and not found.
        /// </summary>
        Task<bool?> Find(Table table, object key, CancellationToken token, string indexName = "ID");
        object GetFieldValue(Table table, string fieldName);
        Array GetFields(Table table, string[,] fieldMappings, int targetColumn);
        Field[] GetForeignKeys(Table featureTable);
        Table GetTable(string tableName);
        ParserRequest GetParserRequest(string expression);
    }
}

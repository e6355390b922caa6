/*
 * Adds to the base database repository a transform-driven generic read, create, update, delete and
 * find on tables, plus field and foreign-key helpers; records are object arrays paired with a
 * string[,] field-mapping grid.
 */
using braraVio.Outlook.Synchronisation.Contracts.Managers.Transformers.Arrays;
using braraVio.Interop.DbServer;
using System;
using System.Threading.Tasks;
using System.Threading;

namespace braraVio.Outlook.Synchronisation.Contracts.DataAccess.Repositories.BraraVio
{
    public interface IBraraVioRepository : IOrgBaseRepository
    {
        Task<T> Read<T>(IOrgTransformArray<T> transform, CancellationToken token);
        Task<object> Create(Table table, object[] record, string[,] fieldMappings, CancellationToken token);
        Task<object> Update(Table table, object[] record, string[,] fieldMappings, CancellationToken token);

        Task<object> Delete(Table table, string key, CancellationToken token, string indexName = "ID");
        /// <summary>
        /// The result is a nullable bool, so callers must handle null as well as true and false.
        /// </summary>
        Task<bool?> Find(Table table, object key, CancellationToken token, string indexName = "ID");
        
        Array GetFields(Table table, string[,] fieldMappings, bool isStartedSyncOnOutlook, int targetColumn = 2);
        Field[] GetForeignKeys(Table featureTable);
    }
}

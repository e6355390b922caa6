/*
 * Holds a snapshot of the CRM's tables, which TakeSnapshot takes with a timer, and lets filing
 * query it by name. Tsc and Tic are the search and import configuration types that each ITableInfo
 * carries. Lookups come as Is checks, Try finds with out results, and plain getters. The table
 * sets split into search tables and import tables, and into their tree nodes, roots, branches and
 * ancestors.
 */
using System.Collections.Generic;
using System.Threading.Tasks;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Watches;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Filing
{
    /// <summary>
    /// The snapshot of the CRM's table structure that filing searches and files in.
    /// </summary>
    public interface IStructuredTableProvider<Tsc, Tic>
        where Tsc : class
        where Tic : class
    {
        ISessionProvider SessionProvider { get; }
        IEnumerable<ITableInfo<Tsc, Tic>> ImportNodeTables { get; }
        IEnumerable<ITableInfo<Tsc, Tic>> SearchNodeTables { get; }
        IEnumerable<ITableInfo<Tsc, Tic>> SearchTables { get; }
        IEnumerable<ITableInfo<Tsc, Tic>> ImportTables { get; }
        IEnumerable<ITableInfo<Tsc, Tic>> Tables { get; }
        Task TakeSnapshot(IExecutionTimer timer);
        bool IsSearchTable(string name);
        /// <summary>
        /// Follows the Try pattern: the bool tells whether table was set to a match.
        /// </summary>
        bool TryFindTable(string name, out ITableInfo<Tsc, Tic> table);
        bool TryFindIntersection(string searchTableName, out ITableInfo<Tsc, Tic> table);
        ITableInfo<Tsc, Tic> GetTable(string tableName);
        bool IsSearchBranchTable(string tableName);
        bool IsImportBranchTable(string name);
        ITableInfo<Tsc, Tic> GetImportBranchTable(string name);
        ITableInfo<Tsc, Tic> GetImportAncestorTable(string name);
        bool IsImportAncestorTable(string name);
        IEnumerable<ITableInfo<Tsc, Tic>> GetImportRootTables();
        bool IsImportRootTable(string name);
    }
}

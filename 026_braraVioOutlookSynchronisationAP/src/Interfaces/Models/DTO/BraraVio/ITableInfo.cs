/*
 * A CRM table with its Tsc search configuration and Tic import configuration, its flags, and
 * Parent and Children links that place it in a tree.
 */
using System.Collections.Generic;
using braraVio.Interop.DbServer;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio
{
    /// <summary>
    /// A CRM table as filing sees it: its search and import configuration and its place in the
    /// PrimaryMaster tree.
    /// </summary>
    public interface ITableInfo<Tsc, Tic>
        where Tsc : class
        where Tic : class
    {
        bool CanWrite { get; }
        string ItemName { get; }
        bool HasRecordFilter { get; }
        bool HasTreeStructure { get; set; }
        string TreeStructureFieldName { get; set; }
        string RecordFilterExpression { get; }
        string Name { get; }
        string DisplayName { get; }
        ITableInfo<Tsc, Tic> Parent { get; set; }
        IList<ITableInfo<Tsc, Tic>> Children { get; }
        Table PrimaryMaster { get; }
        bool IsImportTable { get; }
        bool IsMessageImportTable { get; }
        bool IsAppointmentImportTable { get; }
        bool IsSearchTable { get; }
        Tsc SearchConfig { get; }
        Tic ImportConfig { get; }
        /// <summary>
        /// Takes an ITableSnapshot, which carries the name, write right, display name, primary
        /// master and a property bag.
        /// </summary>
        ITableInfo<Tsc, Tic> FromSnapshot(ITableSnapshot snapshot);
        /// <summary>
        /// Takes a live Table from the database interop.
        /// </summary>
        void SetProperties(Table table);
    }
}

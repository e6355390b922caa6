/*
 * Extends the stored table details with read-only members: the caller's create, read, update and
 * delete rights, readable and writable fields, and relations in both directions. It also exposes
 * indexes, permissions, tenants, users and marked and unmarked record counts. Add and Remove are
 * its only methods.
 */
using System.Collections.Generic;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// A table of the CRM database with its fields, indexes, relations and access.
    /// </summary>
    public interface ITableDescriptor : ITableDetails
    {
        bool CanCreate { get; }

        bool CanDelete { get; }

        bool CanRead { get; }

        bool CanUpdate { get; }

        IEnumerable<IFieldDescriptor> CanReadFromFields { get; }

        IEnumerable<IFieldDescriptor> CanWriteToFields { get; }

        IEnumerable<IRelationDescriptor> DetailRelations { get; }

        IEnumerable<IFieldDescriptor> FieldDescriptors { get; }

        IEnumerable<IIndexDescriptor> IndexDescriptors { get; }

        int MarkedRecordCount { get; }

        IEnumerable<IRelationDescriptor> MasterRelations { get; }

        IEnumerable<IPermission2> Permissions { get; }

        ITableDescriptor PrimaryMaster { get; }

        int SqlUserMarksCookie { get; }

        IEnumerable<ITenant> Tenants { get; }

        int UnmarkedRecordCount { get; }

        IEnumerable<IUser> Users { get; }

        /// <summary>
        /// Add and Remove take any IDataEntityBase rather than a specific descriptor type.
        /// </summary>
        void Add(IDataEntityBase element);

        void Remove(IDataEntityBase element);
    }
}

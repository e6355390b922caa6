/*
 * Declares the settable properties of a table: its SQL name, permission object ids per operation,
 * filter and list expressions, tenancy options, and grouping and subject field ids.
 */
using System;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// The stored details of a table: its names, permissions and expressions, without its fields, indexes and relations.
    /// </summary>
    public interface ITableDetails : IDataEntityBase, ITitledEntity
    {
        Guid? CreatePermissionObjectId { get; set; }

        Guid? DeletePermissionObjectId { get; set; }

        /// <summary>
        /// Delete has both a permission id and an expression, while create, read and update have
        /// only an id; read and write also have list expressions.
        /// </summary>
        string DeletePermissionExpression { get; set; }

        /// <summary>
        /// DisplayName is the only member here without a setter.
        /// </summary>
        string DisplayName { get; }

        string FilterExpression { get; set; }

        Guid? GroupingFieldObjectId { get; set; }

        bool IncludeNewTenants { get; set; }

        MultiTenancyOptions MultiTenancyOptions { get; set; }

        Guid? ReadPermissionObjectId { get; set; }

        string ReadPermissionListExpression { get; set; }

        string ReadUserListExpression { get; set; }

        string SqlName { get; set; }

        Guid? SubjectFieldObjectId { get; set; }

        Guid? UpdatePermissionObjectId { get; set; }

        string WritePermissionListExpression { get; set; }

        string WriteUserListExpression { get; set; }
    }
}

using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// A context for managing metadata.
    /// </summary>
    /// <remarks>
    /// Extends the shared metadata context with tenant management and data factory methods. This allows child
    /// facades to be created a specific tenant and update the shared metadata context isolated to that tenant.
    ///
    /// A specific instance of this interface called the shared metadata context is created to manage the entity definition for children
    /// tenants and lower versions of the application responsible for using these entities.
    /// </remarks>
    public interface IMetadataContext : ISharedMetadataContext
    {
        /// <summary>
        /// A settable switch on the context.
        /// </summary>
        bool IsLicenseUpdateDisabled
        {
            get; set;
        }

        #region Tenant handling

        /// <summary>
        /// Gets the type of this instance.
        /// </summary>
        /// <returns>
        /// The <see cref="T:System.Type" /> instance that represents the exact runtime type
        /// of the current instance.
        /// </returns>
        Type GetType();

        /// <summary>
        /// Gets or sets the current tenant instance.
        /// </summary>
        /// <value>The current tenant or null if not set (default value).</value>
        ITenant CurrentTenant
        {
            // Null by default; tenant-scoped calls such as GetFieldDescriptorsFor work against the
            // current tenant.
            get; set;
        }

        /// <summary>
        /// Gets a value indicating the list of tenants managed by this shared context for the entity type supplied as the
        /// type parameter.
        /// </summary>
        /// <typeparam name="TEntity">The type of the to evaluate.</typeparam>
        /// <param name="entity">Entity where to apply security policy.</param>
        /// <returns></returns>
        /// <remarks>
        /// Metadata entities are maintained in the master tenant for the configuration and application data uses the
        /// security policy to segregate tenants by default.
        ///
        /// If the security policy for an entity does not segregate tenants, then that entity has the same definition
        /// and access for all tenants.
        /// </remarks>
        IEnumerable<ITenant> GetTenantsFor<TEntity>(IDataEntityBase entity) where TEntity : IDataEntityBase;

        #endregion

        /// <summary>
        /// Metadata definition for all containers.
        /// </summary>
        /// <exception cref="!:OrgDataException">Check the inner exception.</exception>
        /// <exception cref="!:OrgDataException">
        ///  Either write or read access required to the binary object referenced.
        /// </exception>
        /// <exception cref="PermissionDeniedException">
        ///  One of the permission lists assigned to the binary object does not permit write access.
        /// </exception>
        /// <exception cref="!:OrgDataException">
        /// The Binary Object to be deleted has other reference(s) and is checked for a foreign key relationship; deletion is disallowed until all
        /// foreign key references are removed.
        /// </exception>
        ICustomFunctions CustomFunctions
        {
            // The exception list is repeated across these collections and names binary objects
            // even for functions.
            get;
        }

        /// <summary>
        /// METADATA definition for all fields.
        /// </summary>
        /// <exception cref="!:OrgDataException">Check the inner exception.</exception>
        /// <exception cref="!:OrgDataException">
        ///  Either write or read access required to the binary object referenced.
        /// </exception>
        /// <exception cref="PermissionDeniedException">
        ///  One of the permission lists assigned to the binary object does not permit write access.
        /// </exception>
        /// <exception cref="!:OrgDataException">
        /// The Binary Object to be deleted has other reference(s) and is checked for a foreign key relationship; deletion is disallowed until all
        /// foreign key references are removed.
        /// </exception>
        IFieldDescriptors FieldDescriptors
        {
            get;
        }

        #region Properties

        /// <summary>
        /// Meta data definition for all persisted variables.
        /// </summary>
        /// <exception cref="!:OrgDataException">Check the inner exception.</exception>
        /// <exception cref="!:OrgDataException">
        ///  Either write or read access required to the binary object referenced.
        /// </exception>
        /// <exception cref="PermissionDeniedException">
        ///  One of the permission lists assigned to the binary object does not permit write access.
        /// </exception>
        /// <exception cref="!:OrgDataException">
        /// The Binary Object to be deleted has other reference(s) and is checked for a foreign key relationship; deletion is disallowed until all
        /// foreign key references are removed.
        /// </exception>
        IPersistedVariables PersistedVariables
        {
            get;
        }

        /// <summary>
        /// Meta data definition for all tables.
        /// </summary>
        /// <exception cref="!:OrgDataException">Check the inner exception.</exception>
        /// <exception cref="!:OrgDataException">
        ///  Either write or read access required to the binary object referenced.
        /// </exception>
        /// <exception cref="PermissionDeniedException">
        ///  One of the permission lists assigned to the binary object does not permit write access.
        /// </exception>
        /// <exception cref="!:OrgDataException">
        /// The Binary Object to be deleted has other reference(s) and is checked for a foreign key relationship; deletion is disallowed until all
        /// foreign key references are removed.
        /// </exception>
        ITableDescriptors TableDescriptors
        {
            get;
        }

        #endregion

        /// <summary>
        /// Gets the access type string value for a given tenant, object (trustee), and reference id. This command allows a user to see their
        /// access to a record without having accessess to records or knowing the structural details. It also allows administrators to view access
        /// as well; notice that while trustee is the value determined and returned, it can differ from the parameter passed due to inheritance
        /// </summary>
        /// <param name="trusteeObjectId">The trustee OBJECT_ID.</param>
        /// <param name="referenceObjectId">The reference OBJECT_ID.</param>
        /// <param name="accessMode">Type of the access mode.</param>
        /// <returns>True if access mode including the specified access is granted; otherwise false.</returns>
        bool CheckAccess(Guid trusteeObjectId, Guid referenceObjectId, AccessMode accessMode);

        /// <summary>
        /// Check read access for the current user and the indicated entity.
        /// </summary>
        /// <param name="trustee">The trustee.</param>
        /// <param name="entity">The entity.</param>
        bool CheckReadAccessForTrustee(IDataEntityBase trustee, IDataEntityBase entity);

        /// <summary>
        /// Change access mode for the specified referenced object id when owned by userId for the role specified including inheritance, if True the access
        /// type role is included in effective mode otherwise is granted as well.
        /// </summary>
        /// <param name="referenceObjectId">The reference object.</param>
        /// <param name="ownerObjectId">The owner object.</param>
        /// <param name="accessType">Type of the access.</param>
        /// <param name="value">The value indicating if the access should be simply included (true) or granted (false) or cleared (null).</param>
        bool ChangeAccess(Guid referenceObjectId, Guid ownerObjectId, AccessMode accessType, bool? value);

        /// <summary>
        /// Clear access mode for the specified referenced object id when owned by user id in the current tenant.
        /// </summary>
        /// <param name="trustee">The trustee entity.</param>
        /// <param name="referenceObjectId">The reference object, default can be shared properties, container or binary entity.</param>
        /// <param name="setDefault">if true the default accessor is set, otherwise all access will be cleared.</param>
        void ClearAccess(Guid? trustee, Guid? referenceObjectId, bool setDefault = true);

        /// <summary>
        /// Gets all accessors in all tenants matching the entity and trustee parameter.
        /// </summary>
        /// <param name="entityObjectId">The entity object.</param>
        /// <returns>
        /// Sequence of accessors matching referenced entity as well as the trustee(if applicable).
        /// </returns>
        IEnumerable<IAccessVector> GetAllAccessVectors(Guid entityObjectId);

        /// <summary>
        /// Gets all accessors in the given context matching the entity and trustee parameter.
        /// </summary>
        /// <param name="entityObjectId">The entity object.</param>
        /// <param name="trusteeObjectId">The trustee OBJECT_ID.</param>
        /// <param name="recursive">If True, then Only return immediate parent accessors.</param>
        /// <returns>
        /// Sequence of accessors matching referenced entity as well as the trustee(if applicable).
        /// </returns>
        IEnumerable<IAccessVector> GetAccessVectors(Guid entityObjectId, Guid? trusteeObjectId = default, bool recursive = true);

        /// <summary>
        /// Gets the access accessors matching the specified permission object identifier.
        /// </summary>
        /// <param name="permissionObjectId">The permission object identifier.</param>
        /// <param name="recursive">A value indicating whether to include inherited parent accessors.</param>
        /// <returns>
        /// Collection of accessors for this identifer.
        /// </returns>
        /// <remarks>
        /// If recursive is true, then only return immediate parent accessors.
        /// </remarks>
        IEnumerable<IAccessVector> GetAccessVectorsForPermission(Guid permissionObjectId, bool recursive = false);

        /// <summary>
        /// Get all accesors in the given context matching the userId parameter.
        /// </summary>
        /// <param name="userObjectId">ID of the user.</param>
        /// <param name="includePermissions">A value indicating whether to include permission entities assigned to the user.</param>
        /// <param name="recursive">If True includes inherited parent accessors with access to read.</param>
        /// <remarks>
        /// If recursive is true, then only return immediate parent accessors.
        /// </remarks>
        IEnumerable<IOwnedAccessVector> GetAccessVectorsForUser(Guid userObjectId, bool includePermissions = false, bool recursive = false);

        /// <summary>
        /// Gets the custom function from the given objectId or specified name.
        /// </summary>
        /// <param name="objectId">The functionName.</param>
        /// <param name="name">The function's name (only SYSTEM administrators can fetch this way).</param>
        /// <returns>null if none found.</returns>
        /// <exception cref="UnauthorizedAccessException">This user does not have access to execute system functions</exception>
        /// <remarks>Use this method to get a custom function by name. Custom function names are not project specific - all custom function names
        /// must be globally unique per configuration METADATA.</remarks>
        Task<IEnumerable<ICustomFunction>> GetCustomFunctionsAsync(Guid objectId = default, string name = null);

        /// <summary>
        /// Gets the array of FieldDescriptors matching the descriptor name; empty, if none found in the current tenant.
        /// </summary>
        /// <param name="tableObjectId">The object's descriptor id.</param>
        /// <returns>All field descriptors for a given table.</returns>
        IEnumerable<IFieldDescriptor> GetFieldDescriptorsFor(Guid tableObjectId);

        /// <summary>
        /// <para>A convenience method to find all fields for a table in the current tenant without having to know how to execute a database search.</para>
        /// </summary>
        /// <param name="tableObjectId">Object ID of the table.</param>
        Task<IEnumerable<IFieldDescriptor>> GetFieldDescriptorsForTableAsync(Guid tableObjectId);

        /// <summary>
        /// Gets the index descriptor matching the specified object ID.
        /// </summary>
        /// <param name="objectId">Object ID of the requested index.</param>
        // ReSharper disable once InconsistentNaming
        Task<IIndexDescriptor> GetIndexDescriptorByObjectId(Guid objectId);

        /// <summary>
        /// Gets the IndexDescriptors for Expand; otherwise empty.
        /// </summary>
        /// <param name="tableObjectId">The ObjectId of the table descriptor to find indexes for.</param>
        Task<IEnumerable<IIndexDescriptor>> GetIndexDescriptorsForTableAsync(Guid tableObjectId);

        /// <summary>
        /// Gets the persist variable with the specified object ID; otherwise null, if it was not found.
        /// </summary>
        /// <param name="objectId">The object ID.</param>
        IPersistedVariable GetPersistedVariable(Guid objectId);

        /// <summary>
        /// Gets the persist variable with the specified object ID; otherwise null, if it was not found.
        /// </summary>
        /// <param name="objectId">The object ID.</param>
        Task<IPersistedVariable> GetPersistedVariableAsync(Guid objectId);

        /// <summary>
        /// Gets the persist variable with the specified name; otherwise null, if it was not found.
        /// </summary>
        /// <param name="name">The name of the persist variable.</param>
        IPersistedVariable GetPersistedVariable(string name);

        /// <summary>
        /// Gets the persist variable with the specified name; otherwise null, if it was not found.
        /// </summary>
        /// <param name="name">The name of the persist variable.</param>
        Task<IPersistedVariable> GetPersistedVariableAsync(string name);

        /// <summary>
        /// Gets properties that can be only modified by the SECURITY OFFICER.
        /// </summary>
        /// <param name="referenceObjectId">The reference entity id.</param>
        IEnumerable<IDataProperty> GetSafePropertiesFor(Guid referenceObjectId);

        /// <summary>
        /// Gets the tenant from property value.
        /// </summary>
        /// <param name="propertyValue">The property value.</param>
        /// <exception cref="!:OrgDataException">Value is not a valid tenant reference.</exception>
        ITenant GetTenantFromPropertyValue(string propertyValue);

        /// <summary>
        /// Accessor changes are saved and removed one at a time; RemoveAccessor also accepts the
        /// reference and owner IDs directly.
        /// </summary>
        void SaveAccessor(IAccessVector accessor);
        void RemoveAccessor(IAccessVector accessor);

        void RemoveAccessor(Guid referenceObjectId, Guid ownerObjectId);

        /// <summary>
        /// Returns an int cookie that must be passed to the matching commit or rollback; an
        /// implementation may raise NoTransactionException when none is in progress.
        /// </summary>
        int BeginTransaction();
        void CommitTransaction(int cookie);
        void RollbackTransaction(int cookie);

        /// <summary>
        /// Saves a single property; Properties is exposed read-only on the entities.
        /// </summary>
        void SaveProperty(IDataProperty property);
    }
}

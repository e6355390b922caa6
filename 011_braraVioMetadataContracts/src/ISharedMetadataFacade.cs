/*
 * Declares what a metadata store offers its callers: transaction control, lookups and lists of
 * stored entities, access entries per trustee and object, property values by group and name, and
 * raw SQL execution. Many reads and writes come as a blocking member paired with a task-based one.
 * Drop, save, script and query execution, relation lookups, the translation lookup and the
 * transaction steps come only as tasks. The store can be disposed both synchronously and
 * asynchronously.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Threading.Tasks;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Security.Contracts;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// Reads and writes the metadata of one database for one user (implemented by the SQL provider's SharedMetadataFacade).
    /// </summary>
    public interface ISharedMetadataFacade : IDisposable, IAsyncDisposable
    {
        string ConnectionString { get; }
        Guid InstanceId { get; }
        IPropertyGroup InstanceProperties { get; }
        Guid? MasterLicenseId { get; }
        IEnumerable<IDataProperty> Properties { get; }
        IEnumerable<IAccessVector> ReferencingAccessors { get; }
        Guid UserObjectId { get; }
        /// <summary>
        /// Transaction control exists only as tasks; the variant below also hands a DbCommand back
        /// to the caller.
        /// </summary>
        Task BeginTransactionAsync();
        Task<DbCommand> BeginTransactionAsyncGetCommand();
        Task CommitTransactionAsync();
        bool CanDrop(IDataEntityBase element);
        /// <summary>
        /// Trustee and object are nullable here, unlike in DenyAccess and GrantAccess. setDefault
        /// defaults to true, as it does in DenyAccess, while GrantAccess takes no setDefault at
        /// all.
        /// </summary>
        void ClearAccess(Guid? trustee, Guid? referenceObjectId, bool setDefault = true);
        Task ClearAccessAsync(Guid? trustee, Guid? referenceObjectId, bool setDefault = true);
        void DenyAccess(Guid trustee, Guid referenceObjectId, AccessMode accessMode, bool setDefault = true);
        Task DenyAccessAsync(Guid trustee, Guid referenceObjectId, AccessMode accessMode, bool setDefault = true);
        /// <summary>
        /// Drop and save are generic over the element type, while CanDrop and ValidateElement take
        /// the element as IDataEntityBase.
        /// </summary>
        Task DropAsync<T>(T element);
        /// <summary>
        /// The query result comes back as a sequence of IDataReaderField arrays, not as a reader.
        /// </summary>
        Task<IEnumerable<IDataReaderField[]>> ExecuteQueryAsync(string query);
        object ExecuteScalar(string commandText);
        Task<object> ExecuteScalarAsync(string commandText);
        /// <summary>
        /// The script's extra arguments are a params array, so a caller may pass none; the outcome
        /// is a bool, not a row count.
        /// </summary>
        Task<bool> ExecuteScriptAsync(string script, params object[] parameters);
        /// <summary>
        /// The key is typed object, so one signature takes either an id or a name, as the parameter
        /// name puts it; Find and GetTenant share this form.
        /// </summary>
        bool Exists<T>(object objectIdOrName);
        Task<bool> ExistsAsync<T>(object objectIdOrName);
        T Find<T>(object objectIdOrName);
        Task<T> FindAsync<T>(object objectIdOrName);
        /// <summary>
        /// The single-entity getters that take fullGraph default it to true, while GetIndexes,
        /// GetList and the relation lookups default it to false.
        /// </summary>
        IBinaryObject GetBinaryObject(Guid objectId, bool fullGraph = true);
        Task<IBinaryObject> GetBinaryObjectAsync(Guid objectId, bool fullGraph = true);
        ICustomFunction GetCustomFunction(Guid objectId, bool fullGraph = true);
        Task<ICustomFunction> GetCustomFunctionAsync(Guid objectId, bool fullGraph = true);
        Task<IEnumerable<IRelationDescriptor>> GetDetailRelationsAsync(Guid referenceObjectId, bool fullGraph = false);
        IFieldDescriptor GetFieldDescriptor(Guid fieldObjectId, bool fullGraph = true);
        Task<IFieldDescriptor> GetFieldDescriptorAsync(Guid fieldObjectId, bool fullGraph = true);
        IIndexDescriptor GetIndex(Guid objectId, bool fullGraph = true);
        Task<IIndexDescriptor> GetIndexAsync(Guid objectId, bool fullGraph = true);
        IEnumerable<IIndexDescriptor> GetIndexes(Guid tableObjectId, bool fullGraph = false);
        Task<IEnumerable<IIndexDescriptor>> GetIndexesAsync(Guid tableObjectId, bool fullGraph = false);
        Guid GetInstanceId();
        Task<Guid> GetInstanceIdAsync();
        /// <summary>
        /// Both parameters are optional, so a call with neither passes null for referenceObjectId
        /// and false for fullGraph.
        /// </summary>
        IEnumerable<T> GetList<T>(Guid? referenceObjectId = default(Guid?), bool fullGraph = false);
        Task<IEnumerable<T>> GetListAsync<T>(Guid? referenceObjectId = default(Guid?), bool fullGraph = false);
        Task<IEnumerable<IRelationDescriptor>> GetMasterRelationsAsync(Guid referenceObjectId, bool fullGraph = false);
        int GetNextFreeTenantCookie();
        IPersistedVariable GetPersistedVariable(Guid objectId, bool fullGraph = true);
        Task<IPersistedVariable> GetPersistedVariableAsync(Guid objectId, bool fullGraph = true);
        /// <summary>
        /// Properties are addressed by group id and name; GetPropertyValue returns the value as a
        /// string, while SaveProperty takes any object.
        /// </summary>
        IDataProperty GetProperty(Guid propertyGroup, string propertyName);
        Task<IDataProperty> GetPropertyAsync(Guid propertyGroup, string propertyName);
        IPropertyGroup GetPropertyGroup(Guid groupObjectId, bool fullGraph = true);
        Task<IPropertyGroup> GetPropertyGroupAsync(Guid groupObjectId, bool fullGraph = true);
        string GetPropertyValue(Guid propertyGroup, string propertyName);
        Task<string> GetPropertyValueAsync(Guid propertyGroup, string propertyName);
        IRelationDescriptor GetRelation(Guid objectId);
        Task<IRelationDescriptor> GetRelationAsync(Guid objectId);
        IEnumerable<ILanguage> GetSupportedLanguages(bool refresh = false);
        Task<IEnumerable<ILanguage>> GetSupportedLanguagesAsync(bool refresh = false);
        ITableDescriptor GetTableDescriptor(Guid tableObjectId, bool fullGraph = true);
        Task<ITableDescriptor> GetTableDescriptorAsync(Guid tableObjectId, bool fullGraph = true);
        ITenant GetTenant(object objectIdOrName);
        Task<ITenant> GetTenantAsync(object objectIdOrName);
        Task<IEnumerable<ITranslation>> GetTranslationByLegacyIdentifierAsync(string identifier);
        IUserMark GetUserMark(Guid objectId);
        Task<IUserMark> GetUserMarkAsync(Guid objectId);
        IUserMarkExpression GetUserMarkExpression(Guid objectId);
        Task<IUserMarkExpression> GetUserMarkExpressionAsync(Guid objectId);
        void GrantAccess(Guid trustee, Guid referenceObjectId, AccessMode accessMode);
        Task GrantAccessAsync(Guid trustee, Guid referenceObjectId, AccessMode accessMode);
        Task RollbackTransactionAsync();
        void RefreshProperties();
        Task RefreshPropertiesAsync();
        Task SaveAsync<T>(T element, params object[] args);
        void SaveProperty(Guid propertyGroupId, string propertyName, object value);
        Task SavePropertyAsync(Guid propertyGroupId, string propertyName, object value);
        void SetSecurityFacade(ISecurityDataFacade securityFacade);
        /// <summary>
        /// The user id is nullable here, while UserObjectId above is not.
        /// </summary>
        bool UserCanReadField(Guid? userObjectid, IFieldDescriptor field);
        bool ValidateElement(IDataEntityBase element);
    }
}

/*
 * Contract for a data provider that is reached through a connection string and opened with a user
 * name and password, giving typed entity access, lookups, validators and persisted variables. Most
 * entity methods are generic and require T to be a class implementing IOrgDataIdentification. Only
 * PersistedVariable and PersistedVariableAsList are marked as service operations; the generic
 * members carry no OperationContract.
 */
namespace braraVio.OrgDataFacade.Public
{
    using System;
	using System.Collections.Generic;
    using System.Globalization;
	using ComponentModel;
    using System.ServiceModel;
    using Model;
    using Model.Validation;

    [ServiceContract]
    public interface IOrgDataProvider : IDisposable
    {
        string Name { get; set;}
        Guid UniqueId { get; }
        string ConnectionString { get; set; }

        IListQueryResult<T> ChangeIndex<T>(string index, string oid, int count, int limit, IEnumerable<string> fieldNames) where T : class, IOrgDataIdentification;
        void Delete<T>(string soid) where T : class, IOrgDataIdentification;
        /// <summary>
        /// The three Delete overloads identify the entry by string id, by Guid or by the entity
        /// itself.
        /// </summary>
        void Delete<T>(Guid oid) where T : class, IOrgDataIdentification;
        void Delete<T>(T entry) where T : class, IOrgDataIdentification;
        /// <summary>
        /// GetAll and GetAllForOid require only that T be a class, unlike the list and paging
        /// methods.
        /// </summary>
        IEnumerable<T> GetAll<T>(string[] fieldNames) where T : class;
        IEnumerable<T> GetAllForOid<T, TMaster>(string oid, int count, string[] fieldNames) where T : class;
        IEnumerable<IOrgDataCountry> GetCountries();
        IDictionary<string, string> GetCurrentRelations<T>();
        IEnumerable<IRelationsResult> GetCurrentRelationsResolved<T>(IDictionary<string, string> relations, string oid = null);
        IOrgDataCountry GetCountryByIso2(string iso2Name);
        /// <summary>
        /// keepLocalCopy defaults to false; T must also implement IOrgDataWithDocuments.
        /// </summary>
        IOrgDataDocumentInfo GetDocument<T>(Guid entryId, Guid docId, bool keepLocalCopy = false) where T : class, IOrgDataWithDocuments;
        IEnumerable<IOrgDataIndexDescriptor> GetIndexesFor<T>() where T : class, IOrgDataIdentification;
        IListQueryResult<T> GetList<T>(string oid, int count, IEnumerable<string> fieldNames) where T : class, IOrgDataIdentification;
        IListQueryResult<T> GetListByPosition<T>(int skipPages, int count, string oid, IEnumerable<string> fieldNames) where T : class, IOrgDataIdentification;
        IListQueryResult<T> GetListForShortcut<T>(string shortcut, int count, string index, IEnumerable<string> fieldNames) where T : class, IOrgDataIdentification;
        IEnumerable<string> GetListShortcuts<T>(string shortcutColumn) where T : class, IOrgDataIdentification;
        T GetNewRecord<T>(IEnumerable<string> fieldNames) where T : class;
        /// <summary>
        /// T is unconstrained here; the table, property, key name and key are passed as values, and
        /// noCache defaults to false.
        /// </summary>
        object GetScalarValueSql<T>(string tableName, string property, string keyName, object key, bool noCache = false);
        T GetSingleEntry<T>(Guid oid, IEnumerable<string> fieldNames) where T : class;
        string GetTablename<T>();
        IOrgDataTypeValidator GetValidator<T>(IEnumerable<string> fieldnames, CultureInfo culture) where T : IOrgDataIdentification;
        /// <summary>
        /// Open takes a license type and returns an int, while TryOpen takes only a user name and
        /// password and returns a bool.
        /// </summary>
        int Open(string username, string password, string licenseType);
        
        [OperationContract]
        [ServiceKnownType(typeof(IOrgDataPersistedVariable))]
        IOrgDataPersistedVariable PersistedVariable(string name);
        
        [OperationContract]
        [ServiceKnownType(typeof(IOrgDataPersistedVariable))]
        IEnumerable<object> PersistedVariableAsList(string name);
        IListQueryResult<T> QuerySearchResult<T>(string index, string value, int count, bool multiIndex, IEnumerable<string> fieldnames) where T : class, IOrgDataIdentification;
        IDataOperationResult Save<T>(T entity) where T : class, IOrgDataIdentification;
        bool TryOpen(string username, string password);
    }
}

/*
 * Abstract base for records that map onto a database table through reflection and attributes.
 * Initialize and InitializeFrom copy the table's current record into this object. They set the
 * identity and permission flags first, then the properties marked with an initialize-from
 * attribute. Each remaining requested name is then resolved to a property and filled from a table
 * field, from the list of document fields, from a parser object resolved from the provider's
 * container, or from a scalar SQL lookup. Save moves the table to a new or an existing record by
 * Oid, writes properties back through UpdateCurrent, inserts or writes the record, and reloads the
 * object when no errors occurred. Static helpers build the mapping dictionaries that subclasses
 * return from the abstract mapping properties, and Dispose releases the documents cached in
 * InternalDocuments.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using Autofac;
using log4net;
using Newtonsoft.Json;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Common.Interop;
using braraVio.Interop.DbServer;
using braraVio.OrgDataFacade.ComponentModel;
using braraVio.OrgDataFacade.Extensions;
using braraVio.OrgDataFacade.Public;
using braraVio.OrgDataFacade.Public.ComponentModel;
using braraVio.OrgDataFacade.Public.Model;

namespace braraVio.OrgDataFacade.Model
{
    /// <summary>
    /// Only properties marked DataMember (Oid, ModifiedBy, ModifiedOn here, plus any in subclasses)
    /// take part in data-contract serialization, and FromJson uses the same marker to choose which
    /// properties it may set.
    /// </summary>
    [Serializable]
    [DataContract]
    public abstract class OrgDataCommon : IOrgDbAware, IOrgDataIdentification, IDisposable
    {
        #region fields
        /// <summary>
        /// One logger shared by every subclass, so warnings from all derived types are logged under
        /// this base type's name.
        /// </summary>
        [NonSerialized] private static readonly ILog _logger = LogManager.GetLogger(typeof(OrgDataCommon));

        /// <summary>
        /// Created lazily through InternalDocuments and excluded from serialization; every value in
        /// it is released when the object is disposed with disposing set to true.
        /// </summary>
        [NonSerialized] private IDictionary<string, Document> _serverDocuments;

        /// <summary>
        /// Makes Dispose idempotent, so cached documents are released at most once.
        /// </summary>
        private bool _isDisposed;

        #endregion

        #region protected

        /// <summary>
        /// Creates the dictionary on first access, so callers never see null; Dispose only walks it
        /// if it was ever created.
        /// </summary>
        protected internal IDictionary<string, Document> InternalDocuments =>
            _serverDocuments ?? (_serverDocuments = new Dictionary<string, Document>());

        #endregion

        #region abstract configuration

        [IgnoreDataMember]
        [JsonIgnore]
        public abstract IEnumerable<string> FieldNames { get; }

        [IgnoreDataMember]
        [JsonIgnore]
        public abstract IEnumerable<string> MandatoryFieldNames { get; }

        /// <summary>
        /// Keys are database field names and values are the properties they map to, as built by
        /// GetMappedProperties; Initialize looks entries up by key, while UpdateCurrent searches by
        /// the property's name to find the database field.
        /// </summary>
        [JsonIgnore]
        protected abstract IDictionary<string, PropertyInfo> MappedProperties { get; }

        /// <summary>
        /// Keyed by property name; Initialize uses an entry only when the requested name is not a
        /// field of the table, and the entry supplies the key field, the parser type and the parser
        /// function.
        /// </summary>
        [JsonIgnore]
        protected abstract IDictionary<string, OrgDataParserReferenceAttribute> MappedParserRelations { get; }

        /// <summary>
        /// Keyed by property name; this is the fallback after MappedParserRelations and drives a
        /// scalar SQL lookup through the provider.
        /// </summary>
        [JsonIgnore]
        protected abstract IDictionary<string, OrgDataReferenceAttribute> MappedRelations { get; }

        #endregion

        #region abstract methods

        /// <summary>
        /// Subclasses implement this entry point; the protected overload further down does the
        /// actual work with an explicit list of field names.
        /// </summary>
        public abstract IDataOperationResult Save<T>(Database database, Table table, DataOperationResult result) where T : IOrgDataIdentification;

        #endregion

        #region IOrgDataIdentification

        /// <inheritdoc />
        [DataMember]
        [OrgDbFieldName("Id")]
        public Guid Oid { get; set; }

        /// <inheritdoc />
        [OrgDataIgnoreProperty]
        public bool CanDelete { get; set; }

        /// <inheritdoc />
        [OrgDataIgnoreProperty]
        public bool CanInsert { get; set; }

        /// <inheritdoc />
        [OrgDataIgnoreProperty]
        public bool CanRead { get; set; }

        /// <inheritdoc />
        [OrgDataIgnoreProperty]
        public bool CanWrite { get; set; }

        /// <inheritdoc />
        [OrgDataInitializeFrom("AngelegtDurch")]
        public string CreatedBy { get; set; }

        /// <inheritdoc />
        public DateTime CreatedOn { get; set; }

        /// <inheritdoc />
        [DataMember]
        public string ModifiedBy { get; set; }

        /// <inheritdoc />
        [DataMember]
        public DateTime ModifiedOn { get; set; }

        /// <inheritdoc />
        [JsonIgnore]
        public string ActiveMasterItemEpressionValue { get; private set; }

        /// <inheritdoc />
        [JsonIgnore]
        public string ItemExpressionValue { get; private set; }

        #endregion

        #region IDisposable Members

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources
        /// </summary>
        public void Dispose()
        {
            // Calls the core routine with disposing set to true, then suppresses finalization,
            // following the standard dispose pattern.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources
        /// </summary>
        /// <param name="disposing">Freigabemodus</param>
        protected void Dispose(bool disposing)
        {
            // A second call returns here, so documents are never released twice.
            if (_isDisposed)
            {
                return;
            }

            if (disposing)
            {
                if (_serverDocuments != null)
                {
                    foreach (var doc in _serverDocuments.Values)
                    {
                        // Each cached document is released if it is a COM object; the dictionary
                        // itself is not cleared.
                        doc.ReleaseIfComObject(false);
                    }
                }
            }

            // This is set even when disposing is false, so a later Dispose(true) will not release
            // the documents.
            _isDisposed = true;
        }

        #endregion

        #region public basic operations

        /// <inheritdoc />
        public virtual void FromJson(JsonObjectTree jsonData)
        {
            // Only DataMember properties qualify, and JSON keys are matched case-insensitively, so
            // "oid" sets Oid. Keys with no matching property are ignored. A value of the wrong
            // type makes PropertyInfo.SetValue throw an ArgumentException.
            var properties = GetType().GetRuntimeProperties().Where(p => p.GetCustomAttributes(typeof(DataMemberAttribute)).Any()).ToList();

            foreach (var entry in jsonData)
            {
                var result = properties.FirstOrDefault(p => p.Name.Equals(entry.Key, StringComparison.InvariantCultureIgnoreCase));
                result?.SetValue(this, entry.Value);
            }
        }

        /// <inheritdoc />
        public virtual void InitializeNew(IEnumerable<string> fieldNames, Table table, IOrgDataProvider provider)
        {
            // A name is skipped unless it is a public property or a key in MappedProperties, and
            // also unless the table has such a field; the mapped entry is read, but only its
            // presence matters.
            foreach (var fieldName in fieldNames)
            {
                if (GetType().GetProperty(fieldName) == null)
                {
                    if (MappedProperties.Keys.Contains(fieldName))
                    {
                        // ReSharper disable once UnusedVariable
                        var prop = MappedProperties[fieldName];
                    }
                    else
                    {
                        continue;
                    }
                }

                if (!table.Fields.IsItem(fieldName))
                {
                    continue;
                }

                // For a new record, each qualifying field runs its default-value parser request;
                // no property on this object is assigned here.
                table.Fields[fieldName].DefaultValueParserRequest();
            }
        }

        /// <inheritdoc />
        [SuppressMessage("ReSharper", "CyclomaticComplexity")]
        public virtual void Initialize(Database database, IEnumerable<string> fields, Table table, IOrgDataProvider provider)
        {
            // Guard throws on a null sequence; the copy into a List lets the removals below work
            // without touching the caller's sequence.
            var fieldNames = Guard.ArgumentNotNull(fields, "fieldNames").ToList();

            var type = GetType();
            
            // Remove ignored properties.
            foreach (var propName in type.GetRuntimeProperties().Where(p => p.GetCustomAttributes(typeof(OrgDataIgnorePropertyAttribute)).Any()).Select(s => s.Name))
            {
                // Remove takes out only the first occurrence, so a name listed twice still reaches
                // the main loop once. The four permission flags carry this marker and are set by
                // InitializeCommonProperties instead.
                fieldNames.Remove(propName);
            }

            // Oid and the permission flags are set before anything else; Guid.Parse throws a
            // FormatException if the record's Oid is not a GUID string.
            InitializeCommonProperties(fieldNames, table, type);

            // Each property with an initialize-from attribute, for example CreatedBy reading field
            // "AngelegtDurch", is filled here and then dropped from the list, so the generic loop
            // neither overwrites it nor throws for a missing mapping.
            foreach (var property in type.GetRuntimeProperties().Where(p => p.GetCustomAttributes(typeof(OrgDataInitializeFromAttribute)).Any()))
            {
                if (!(property.GetCustomAttributes(typeof(OrgDataInitializeFromAttribute)).FirstOrDefault() is OrgDataInitializeFromAttribute pInfo))
                    continue;

                InitializeFromReferencedPropertyOrFunction(database, table, property, pInfo);
                fieldNames.Remove(property.Name);
            }

            // The table's "ItemExpression" setting is copied when present; a value that is not a
            // string becomes null through the as-cast.
            if (table.Properties.IsItem("ItemExpression"))
            {
                var prop = table.Properties["ItemExpression"];
                ItemExpressionValue = prop.Value as string;
            }

            // ActiveMaster may be null, in which case ActiveMasterItemEpressionValue keeps its
            // previous value.
            var activeMasterTable = table.ActiveMaster;
            if (activeMasterTable != null && activeMasterTable.Properties.IsItem("ItemExpression"))
            {
                var prop = activeMasterTable.Properties["ItemExpression"];
                ActiveMasterItemEpressionValue = prop.Value as string;
            }

            foreach (var name in fieldNames)
            {
                // GetProperty matches a public property by its exact name. If there is none, the
                // name is treated as a database field key in MappedProperties, and an unmapped
                // name throws InvalidCastException, which ends the whole load and leaves already
                // assigned properties as they are.
                var property = type.GetProperty(name);
                if (property == null)
                {
                    var candidates = MappedProperties.Where(p => p.Key == name).ToArray();
                    if (!candidates.Any())
                    {
                        throw new InvalidCastException($"There is no mapping for field '{name}' in type '{type.FullName}'!");
                    }

                    property = candidates[0].Value;
                }

                if (property == null)
                {
                    _logger.Warn($"FAILED loading property '{name}' - no such property and no mapping exists!");
                    
                    continue;
                }

                // The name "documents" is matched in any case and yields a list built from every
                // document-typed field whose document has a non-empty oid, whether or not those
                // fields were requested.
                if (name.ToLowerInvariant() == "documents")
                {
                    var documents = table.Fields.Cast<Field>().Where(field => field.Type == OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_DOCUMENT && field.Document != null && !string.IsNullOrEmpty(field.Document._Oid)).Select(field => new OrgDataDocumentInfo(field)).Cast<IOrgDataDocumentInfo>().ToList();

                    property.SetValue(this, documents);
                }
                else if (table.Fields.IsItem(name))
                {
                    // Document fields are skipped because they are exposed only through the
                    // documents list; any other field's raw value is assigned to the property, and
                    // continue moves on to the next name.
                    switch (table.Fields[name].Type)
                    {
                        case OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_DOCUMENT:
                            continue;
                        default:
                            property.SetValue(this, table.Fields[name].Value);
                            continue;
                    }
                }
                else if (provider != null)
                {
                    // Failures while resolving a relation only log a warning, so one bad relation
                    // does not stop the remaining names from loading.
                    try
                    {
                        // When no entry exists, FirstOrDefault on the dictionary returns a default
                        // pair whose Value is null, which leads on to the SQL relation check.
                        var parserRelation = MappedParserRelations.FirstOrDefault(p => p.Key == name).Value;
                        if (parserRelation != null)
                        {
                            if (table.Fields.IsItem(parserRelation.KeyProperty))
                            {
                                var key = table.Fields[parserRelation.KeyProperty].Value;

                                // The provider is cast to the concrete OrgDataProvider for its
                                // container; any other IOrgDataProvider implementation throws
                                // InvalidCastException, which the catch below logs.
                                var value = ResolveParsedValue(parserRelation, key, (OrgDataProvider)provider);

                                property.SetValue(this, value);
                            }
                            else
                            {
                                _logger.Warn($"FAILED! Could not find key property '{parserRelation.KeyProperty}' on type '{GetType().FullName}'!");
                            }

                            // Continuing whether or not the key field was found keeps a
                            // parser-mapped property from ever falling through to the SQL
                            // relation.
                            continue;
                        }

                        var orgDataRelation = MappedRelations.FirstOrDefault(p => p.Key == name).Value;
                        if (orgDataRelation == null)
                        {
                            _logger.Warn($"FAILED loading property '{name}' - relation not defined!");

                            continue;
                        }

                        if (!table.Fields.IsItem(orgDataRelation.KeyProperty))
                        {
                            _logger.Warn($"FAILED loading property '{name}' - Field '{orgDataRelation.KeyProperty}' does not exist in table '{table.Name}'!");
                             
                            continue;
                        }

                        var relationKey = table.Fields[orgDataRelation.KeyProperty].Value;

                        // The key read from the relation's key field is passed with the relation's
                        // table, field and search field, and the single string value returned
                        // becomes the property value.
                        var relationValue = provider.GetScalarValueSql<string>(orgDataRelation.Tablename, orgDataRelation.FieldName, orgDataRelation.SearchFieldName, relationKey);

                        property.SetValue(this, relationValue);
                    }
                    catch (Exception ex)
                    {
                        _logger.Warn(ex, $"FAILED loading relation value for property '{name}'");
                    }
                }
            }
        }

        /// <inheritdoc />
        [SuppressMessage("ReSharper", "CyclomaticComplexity")]
        public virtual void InitializeFrom<T>(Database database, IEnumerable<string> fields, Table table, IOrgDataProvider provider)
        {
            // Works like Initialize, but the property set comes from T instead of the runtime
            // type, and ignored-property names are not removed, so they pass through the generic
            // loop when requested.
            var fieldNames = Guard.ArgumentNotNull(fields, "fieldNames").ToList();

            // For an interface, the first type in the executing assembly that implements it is
            // taken, so DefinedTypes order decides which one is used; properties of that type are
            // then set on this instance, and SetValue throws TargetException if this object is not
            // of that type.
            var type = typeof(T).IsInterface ? Assembly.GetExecutingAssembly().DefinedTypes.FirstOrDefault(p => p.ImplementedInterfaces.Contains(typeof(T))) : typeof(T);
            
            if (type == null)
            {
                // Raised when T is an interface that no type in the executing assembly implements.
                throw new InvalidOperationException($"Type '{typeof(T).Name}' does not exist!");
            }
            
            InitializeCommonProperties(fieldNames, table, type);

            foreach (var property in type.GetRuntimeProperties().Where(p => p.GetCustomAttributes(typeof(OrgDataInitializeFromAttribute)).Any()))
            {
                if (!(property.GetCustomAttributes(typeof(OrgDataInitializeFromAttribute)).FirstOrDefault() is OrgDataInitializeFromAttribute pInfo))
                    continue;

                InitializeFromReferencedPropertyOrFunction(database, table, property, pInfo);
                fieldNames.Remove(property.Name);
            }

            if (table.Properties.IsItem("ItemExpression"))
            {
                var prop = table.Properties["ItemExpression"];
                ItemExpressionValue = prop.Value as string;
            }

            var activeMasterTable = table.ActiveMaster;
            if (activeMasterTable != null && activeMasterTable.Properties.IsItem("ItemExpression"))
            {
                var prop = activeMasterTable.Properties["ItemExpression"];
                ActiveMasterItemEpressionValue = prop.Value as string;
            }

            // Resolution order per name: a direct property, then a MappedProperties key, then the
            // documents list, a table field, a parser relation, and finally an SQL relation when a
            // provider is given.
            foreach (var name in fieldNames)
            {
                var property = type.GetProperty(name);
                if (property == null)
                {
                    var candidates = MappedProperties.Where(p => p.Key == name).ToArray();
                    if (!candidates.Any())
                    {
                        throw new InvalidCastException($"There is no mapping for field '{name}' in type '{typeof(T).FullName}'!");
                    }

                    property = candidates[0].Value;
                }

                if (property == null)
                {
                    _logger.Warn($"FAILED loading property '{name}' - no such property and no mapping exists!");
                    continue;
                }

                if (name.ToLowerInvariant() == "documents")
                {
                    var documents = table.Fields.Cast<Field>().Where(field => field.Type == OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_DOCUMENT && field.Document != null && !string.IsNullOrEmpty(field.Document._Oid)).Select(field => new OrgDataDocumentInfo(field)).Cast<IOrgDataDocumentInfo>().ToList();

                    property.SetValue(this, documents);
                }
                else if (table.Fields.IsItem(name))
                {
                    switch (table.Fields[name].Type)
                    {
                        case OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_DOCUMENT:
                            continue;
                        default:
                            property.SetValue(this, table.Fields[name].Value);
                            continue;
                    }
                }
                else if (provider != null)
                {
                    try
                    {
                        var parserRelation = MappedParserRelations.FirstOrDefault(p => p.Key == name).Value;
                        if (parserRelation != null)
                        {
                            if (table.Fields.IsItem(parserRelation.KeyProperty))
                            {
                                var key = table.Fields[parserRelation.KeyProperty].Value;

                                var value = ResolveParsedValue(parserRelation, key, (OrgDataProvider)provider);

                                property.SetValue(this, value);
                            }
                            else
                            {
                                _logger.Warn($"FAILED! Could not find key property '{parserRelation.KeyProperty}' on type '{GetType().FullName}'!");
                            }

                            continue;
                        }

                        var orgDataRelation = MappedRelations.FirstOrDefault(p => p.Key == name).Value;
                        if (orgDataRelation == null)
                        {
                            _logger.Warn($"FAILED loading property '{name}' - relation not defined!");

                            continue;
                        }

                        if (!table.Fields.IsItem(orgDataRelation.KeyProperty))
                        {
                            _logger.Warn($"FAILED loading property '{name}' - Field '{orgDataRelation.KeyProperty}' does not exist in table '{table.Name}'!");
                            
                            continue;
                        }

                        var relationKey = table.Fields[orgDataRelation.KeyProperty].Value;

                        // With a null provider, as in the reload after Save, this whole relation
                        // branch is skipped without any log entry.
                        var relationValue = provider.GetScalarValueSql<string>(orgDataRelation.Tablename, orgDataRelation.FieldName, orgDataRelation.SearchFieldName, relationKey);

                        property.SetValue(this, relationValue);
                    }
                    catch (Exception ex)
                    {
                        _logger.Warn(ex, $"FAILED loading relation value for property '{name}'");
                    }
                }
            }
        }

        /// <summary>
        /// Each value is assigned only when the resolved type has a property of that name; write
        /// and delete rights come from the record-level flags CanWriteRecord and CanDeleteRecord.
        /// </summary>
        private void InitializeCommonProperties(IList<string> fields, Table table, Type otype)
        {
            otype.GetProperty("Oid")?.SetValue(this, Guid.Parse(table.RecordOid));
            otype.GetProperty("CanRead")?.SetValue(this, table.CanRead);
            otype.GetProperty("CanWrite")?.SetValue(this, table.CanWriteRecord);
            otype.GetProperty("CanDelete")?.SetValue(this, table.CanDeleteRecord);
            otype.GetProperty("CanInsert")?.SetValue(this, table.CanInsert);
        }

        /// <summary>
        /// A custom parser function takes precedence over a referenced field. An unknown request or
        /// a missing field only logs a warning and leaves the property unchanged.
        /// </summary>
        private void InitializeFromReferencedPropertyOrFunction(Database database, Table table, PropertyInfo property, OrgDataInitializeFromAttribute pInfo)
        {
            // parser
            if (!string.IsNullOrEmpty(pInfo.CustomFunction))
            {
                // The named parser request is created in normal mode and, further down, evaluated
                // in read mode; its result is stored unconverted.
                var parserRequest = database.Parser.CreateRequest(pInfo.CustomFunction, OrgDbCreateRequestEnum.ORGDB_CREATEREQUEST_NORMAL);
                if (parserRequest == null)
                {
                    _logger.Warn($"ParserRequest '{pInfo.CustomFunction}' is unknown in this database!");
                    return;
                }

                // property refers to result of the parser function... set the function result as property value
                property.SetValue(this, parserRequest.Evaluate(OrgDbFieldEvalModesEnum.ORGDB_FIELDEVALMODE_READ));

                return;
            }

            // field
            var propertyReferencesField = pInfo.OrgDbFieldname;
            if (table.Fields.IsItem(propertyReferencesField))
            {
                property.SetValue(this, table.Fields[propertyReferencesField].Value);

                return;
            }

            _logger.Warn($"Invalid field '{propertyReferencesField}' referenced on property '{property.Name}' in table '{table.Name}'");
        }

        /// <inheritdoc />
        public virtual void InitializeFrom<T>(IEnumerable<string> fieldNames, int index, Array data, IOrgDataProvider provider)
        {
            // Only fieldNames is checked here; a null data array fails at its first GetValue call.
            Guard.ArgumentNotNull(fieldNames, nameof(fieldNames));

            var type = typeof(T).IsInterface ? Assembly.GetExecutingAssembly().DefinedTypes.FirstOrDefault(p => p.ImplementedInterfaces.Contains(typeof(T))) : typeof(T);

            if (type == null)
            {
                throw new InvalidOperationException($"Type '{typeof(T).Name}' does not exist!");
            }

            var oidProperty = type.GetProperty("Oid");
            // data is a two-dimensional array whose first dimension reaches down to -2. Row -2
            // holds the record Oid, and row i holds the value of the i-th field name, with index
            // selecting the record. With names ["Name","City"] and index 3, Oid comes from
            // data[-2,3], Name from data[0,3] and City from data[1,3].
            oidProperty?.SetValue(this, Guid.Parse(data.GetValue(-2,index).ToString()));

            var fields = fieldNames.ToArray();

            for (var i = 0; i < fields.Count(); i++)
            {
                string name = fields[i];

                // The variable first used for Oid is reused for each field, and the same
                // property-then-mapping lookup as in Initialize applies.
                oidProperty = type.GetProperty(name);
                if (oidProperty == null)
                {
                    var candidates = MappedProperties.Where(p => p.Key == name).ToArray();
                    if (!candidates.Any())
                    {
                        throw new InvalidCastException($"There is no mapping for field '{name}' in type '{typeof(T).FullName}'!");
                    }

                    oidProperty = candidates[0].Value;
                }

                // The array value is assigned as-is, so its type must match the property's type or
                // SetValue throws.
                oidProperty.SetValue(this, data.GetValue(i, index));
            }
        }

        [SuppressMessage("ReSharper", "CyclomaticComplexity")]
        protected virtual IDataOperationResult Save<T>(Database database, Table table, string[] fieldnames, DataOperationResult result)
            where T : IOrgDataIdentification
        {
            Guard.ArgumentNotNull(table, nameof(table));
            Guard.ArgumentNotNull(result, nameof(result));
            Guard.ArgumentNotNull(fieldnames, nameof(fieldnames));

            try
            {
                _logger.Debug($"Saving to table '{table.Name}'.");

                IEnumerable<IDataOperationError> errors;

                // An empty Oid marks a new record. Any other Oid is looked up in the table and its
                // record is overwritten.
                if (Oid == Guid.Empty)
                {
                    // The table is switched to the record returned by its indexer with false
                    // before any property values are copied into it.
                    table.SetRecord(table[false]);

                    errors = UpdateCurrent(table, fieldnames);

                    // Insert runs only when UpdateCurrent reported no errors; otherwise nothing is
                    // stored and the errors go to the result.
                    if (errors == null || !errors.Any())
                    {
                        var options = OrgDbNavEnum.ORGDB_NAV_NORMAL;
                        table.Insert(options);
                    }
                }
                else
                {
                    var options = OrgDbNavEnum.ORGDB_NAV_NORMAL;

                    // The Oid is formatted with braces to locate the existing record, which
                    // UpdateCurrent then modifies before Write.
                    table.FindOid(Oid.ToStringWithBraces(), options);

                    errors = UpdateCurrent(table, fieldnames);

                    if (errors == null || !errors.Any())
                    {
                        options = OrgDbNavEnum.ORGDB_NAV_NORMAL;
                        table.Write(options);
                    }
                }

                if (errors != null)
                {
                    foreach (var e in errors)
                    {
                        result.Errors.Add(e);
                    }
                }

                // Success looks at every error in the result, including any that the caller added
                // before, so earlier errors make this save report failure too.
                result.Success = result.Errors == null || !result.Errors.Any();

                if (result.Success)
                {
                    // Reloading with a null provider refreshes fields, the documents list and
                    // initialize-from properties, but leaves parser and SQL relation properties as
                    // they were.
                    InitializeFrom<T>(database, fieldnames, table, null);
                }

                // Result is set to this object whether or not the save succeeded.
                result.Result = this;
            }
            catch (Exception ex)
            {
                // The error names the table's last save-error field; Success is not assigned on
                // this path, so it keeps its earlier value.
                var error = new DataOperationError
                {
                    Fieldname = table.LastSaveErrorField.Name,
                    Tablename = table.Name,
                    Message = ex.Message
                };

                result.Errors?.Add(error);
                _logger.Warn(ex, error.ToString());
            }

            return result;
        }

        /// <summary>
        /// Copies each named property into the table's current record and returns the problems
        /// found instead of throwing. Strings are trimmed and checked against the field length.
        /// Only string, bool, int, long and DateTime properties are written, and properties of any
        /// other type are left out silently.
        /// </summary>
        protected virtual IEnumerable<IDataOperationError> UpdateCurrent(_Table table, string[] fieldnames)
        {
            var errors = new List<IDataOperationError>();

            foreach (var name in fieldnames)
            {
                var property = GetType().GetProperty(name);
                if (property == null)
                {
                    _logger.Warn($"Field '{name}' is not a property of type '{GetType().Name}'.");
                    continue;
                }

                var vname = name;

                // When the property name is not a field name, the database name is taken from
                // MappedProperties. Oid declared with OrgDbFieldName("Id") has no field "Oid", so
                // the entry whose property is Oid gives vname "Id".
                if (!table.Fields.IsItem(vname))
                {
                    var propertyDefinition = MappedProperties.FirstOrDefault(p => p.Value.Name == name);
                    if (propertyDefinition.Key == null || propertyDefinition.Value == null)
                    {
                        _logger.Warn($"Field '{name}' is not a mapped property of type '{GetType().Name}'!");
                        continue;
                    }

                    if (propertyDefinition.Value.Name != name)
                    {
                        continue;
                    }

                    vname = propertyDefinition.Key;

                    if (!table.Fields.IsItem(vname))
                    {
                        continue;
                    }
                }

                var field = table.Fields[vname];

                // Fields the table reports as not writable are skipped without an error.
                if (!field.CanWrite)
                    continue;

                var value = property.GetValue(this);

                var s = value as string;
                if (s != null)
                {
                    s = s.Trim();

                    var l = field.StringLength;
                    // A StringLength of 0 disables the check. With length 10, the input "
                    // abcdefghijk " trims to 11 characters, so an error is added and the field is
                    // left untouched.
                    if (l != 0 && l < s.Length)
                    {
                        var error = new DataOperationError();
                        error.Fieldname = name;
                        error.Tablename = table.Name;
                        error.Message = $"Feld darf nur {l} Zeichen lang sein";

                        errors.Add(error);

                        continue;
                    }
                }

                try
                {
                    if (property.PropertyType == typeof(string))
                    {
                        // The trimmed text is stored, and a null string is stored as an empty
                        // string.
                        field.Value = s ?? "";
                    }
                    else if (property.PropertyType == typeof(bool))
                    {
                        field.Value = value;
                    }
                    else if (property.PropertyType == typeof(int) || property.PropertyType == typeof(long))
                    {
                        if (field.Value != value)
                        {
                            field.Value = value;
                        }
                    }
                    else if (property.PropertyType == typeof(DateTime))
                    {
                        if (!(value is DateTime))
                        {
                            _logger.Warn($"Could not convert value to a DateTime Type: {value.GetType().FullName} [{value}]");
                            continue;
                        }

                        var dt = (DateTime)value;

                        // DateTime.MinValue and the provider's minimum date both mean "no date";
                        // the field is set to its empty special value unless it has a save-check
                        // parser request with an expression.
                        if (dt == DateTime.MinValue || dt == OrgDataProvider.OrgDbMinDateTime)
                        {
                            var saveParamenterRequest = field.SaveCheckParserRequest();
                            if (string.IsNullOrEmpty(saveParamenterRequest?.Expression))
                            {
                                field.Value = field.get_SpecialValue(OrgDbFieldEvalModesEnum.ORGDB_FIELDEVALMODE_EMPTY);
                            }

                            // save value as is
                        }
                        else
                        {
                            field.Value = dt;
                        }
                    }
                }
                catch (Exception ex)
                {
                    // A failed assignment becomes an error for this field only, and the loop goes
                    // on with the next name.
                    var error = new DataOperationError
                    {
                        Fieldname = table.LastSaveErrorField.Name,
                        Tablename = table.Name,
                        Message  = $"\n{name} [{vname}]: {ex.Message}"
                    };

                    errors.Add(error);
                    _logger.Error(ex, error.ToString());
                }
            }

            return errors;
        }

        /// <summary>
        /// Both dictionaries are filled in one pass over the properties and keyed by property name;
        /// Dictionary.Add throws ArgumentException if a name occurs twice.
        /// </summary>
        protected static void CreateMappedRelations<T>(out IDictionary<string, OrgDataReferenceAttribute> referenceAttributes,
            out IDictionary<string, OrgDataParserReferenceAttribute> parserReferenceAttributes)
        {
            referenceAttributes = new Dictionary<string, OrgDataReferenceAttribute>();
            parserReferenceAttributes = new Dictionary<string, OrgDataParserReferenceAttribute>();

            foreach (var property in (typeof(T).IsInterface ? Assembly.GetExecutingAssembly().DefinedTypes.FirstOrDefault(p => p.ImplementedInterfaces.Contains(typeof(T))) : typeof(T)).GetRuntimeProperties())
            {
                if (property.GetCustomAttributes(typeof(OrgDataReferenceAttribute)).FirstOrDefault() is OrgDataReferenceAttribute reference)
                {
                    referenceAttributes.Add(property.Name, reference);
                }

                if (property.GetCustomAttributes(typeof(OrgDataParserReferenceAttribute)).FirstOrDefault() is OrgDataParserReferenceAttribute parserReference)
                {
                    parserReferenceAttributes.Add(property.Name, parserReference);
                }
            }
        }

        /// <summary>
        /// The key is read from the attribute's Name property via reflection, for example "Id" for
        /// Oid; attributes without a Name property are skipped, and two properties that map to the
        /// same database name make Add throw.
        /// </summary>
        protected static IDictionary<string, PropertyInfo> GetMappedProperties<T>() where T : class
        {
            var result = new Dictionary<string, PropertyInfo>();
            var properties = (typeof(T).IsInterface ? Assembly.GetExecutingAssembly().DefinedTypes.FirstOrDefault(p => p.ImplementedInterfaces.Contains(typeof(T))) : typeof(T)).GetRuntimeProperties();

            foreach (var property in properties)
            {
                var attributes = property.GetCustomAttributes(typeof(OrgDbFieldNameAttribute)).ToArray();
                if (!attributes.Any())
                    continue;

                var attr = attributes.First();
                var dbFieldName = attr?.GetType().GetProperty("Name");

                if (dbFieldName == null)
                    continue;

                result.Add(dbFieldName.GetValue(attr).ToString(), property);
            }

            return result;
        }

        /// <summary>
        /// Keyed by property name, and only the first parser-reference attribute of each property
        /// is used.
        /// </summary>
        protected static IDictionary<string, OrgDataParserReferenceAttribute> GetMappedParserRelations<T>()
            where T : class
        {
            var result = new Dictionary<string, OrgDataParserReferenceAttribute>();
            var properties = (typeof(T).IsInterface ? Assembly.GetExecutingAssembly().DefinedTypes.
                FirstOrDefault(p => p.ImplementedInterfaces.Contains(typeof(T))) : typeof(T)).GetRuntimeProperties();

            foreach (var property in properties)
            {
                var attributes = property.GetCustomAttributes(typeof(OrgDataParserReferenceAttribute)).ToArray();
                if (!attributes.Any())
                    continue;

                var attr = attributes.First() as OrgDataParserReferenceAttribute;
                if (attr == null)
                    continue;

                result.Add(property.Name, attr);
            }

            return result;
        }

        /// <summary>
        /// Same shape as GetMappedParserRelations, but collects the references that drive the
        /// scalar SQL lookup.
        /// </summary>
        protected static IDictionary<string, OrgDataReferenceAttribute> GetMappedRelations<T>() where T : class
        {
            var result = new Dictionary<string, OrgDataReferenceAttribute>();
            var properties = (typeof(T).IsInterface ? Assembly.GetExecutingAssembly().DefinedTypes.
                FirstOrDefault(p => p.ImplementedInterfaces.Contains(typeof(T))) : typeof(T)).GetRuntimeProperties();

            foreach (var property in properties)
            {
                var attributes = property.GetCustomAttributes(typeof(OrgDataReferenceAttribute)).ToArray();
                if (!attributes.Any())
                    continue;

                var attr = attributes.First() as OrgDataReferenceAttribute;
                if (attr == null)
                    continue;

                result.Add(property.Name, attr);
            }

            return result;
        }

        private static object ResolveParsedValue(OrgDataParserReferenceAttribute parserRelation, object key, OrgDataProvider provider)
        {
            // Resolves the parser type from the provider's Autofac container; an unregistered type
            // makes Resolve throw, which the calling loop catches and logs.
            var parserInstance = provider.Container.Resolve(parserRelation.ParserType);
            if (parserInstance == null)
            {
                _logger.Warn($"FAILED resolving the parser '{parserRelation.ParserType.FullName}'");

                return null;
            }

            // The parser method is looked up by name with one parameter of the key's exact runtime
            // type, so an int key looks for a method taking int. A null key throws here and is
            // caught by the caller.
            var method = parserInstance.GetType().GetRuntimeMethod(parserRelation.ParserFunction, new[] { key.GetType() });

            if (method == null)
            {
                _logger.Warn($"FAILED! The method '{parserRelation.ParserFunction}' does not exist on type '{parserRelation.ParserType.FullName}'!");
                return null;
            }

            // The method's return value is stored without conversion, so its type must suit the
            // target property.
            return method.Invoke(parserInstance, new[] { key });
        }

        #endregion
    }
}

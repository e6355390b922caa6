using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations.Schema;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using Autofac;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Interop.DbServer;
using braraVio.OrgDataFacade.ComponentModel;
using braraVio.OrgDataFacade.Model.Validation;
using braraVio.OrgDataFacade.Public;
using braraVio.OrgDataFacade.Public.ComponentModel;
using braraVio.OrgDataFacade.Public.Diagnostics;
using braraVio.OrgDataFacade.Public.Model;
using braraVio.OrgDataFacade.Public.Model.Validation;

namespace braraVio.OrgDataFacade.Model
{
    /// <summary>
    /// The org data provider over one OrgDb database file: a session opened as a user (Open), the
    /// records of the entity types' tables (OrgDataTable, else Entity Framework's Table) read into and saved from 070's entities,
    /// the database's persisted variables and the validators built from field properties. The
    /// countries come from the database's SQL Server tables (OrgDataContext).
    /// </summary>
    public class OrgDataProvider : IOrgDataProvider
    {
        #region Fields

        /// <summary>
        /// The OrgDb server's empty date (OLE automation date 0).
        /// </summary>
        public static readonly DateTime OrgDbMinDateTime = DateTime.FromOADate(0);

        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(OrgDataProvider));

        private static readonly ValidationType[] _validationTypes =
        {
            ValidationType.MaxLength, ValidationType.Pattern, ValidationType.ExpressionPattern,
            ValidationType.XPathEncode, ValidationType.XPathEncodeNode
        };

        private readonly string _odbPath;
        private readonly IDictionary<string, object> _scalarCache = new ConcurrentDictionary<string, object>();
        private IOrgDataSession _session;

        #endregion

        /// <summary>
        /// The callers resolve the provider with the parameters "container" (their lifetime scope)
        /// and "odbPath" (the database file).
        /// </summary>
        public OrgDataProvider(ILifetimeScope container, string odbPath)
        {
            _odbPath = Guard.ArgumentNotNull(odbPath, nameof(odbPath));
            ConnectionString = odbPath;
            Container = Guard.ArgumentNotNull(container, nameof(container)).BeginLifetimeScope(builder =>
            {
                builder.RegisterInstance(this).As<IOrgDataProvider>().ExternallyOwned();
                builder.RegisterType<OrgDataCustomParser>();
                builder.RegisterType<OrgDataValidator>().As<IOrgDataValidator>();
                builder.Register(c => new OrgDataContext(Session.OrgDbConnectionString)).As<IOrgDataContext>();
            });
        }

        #region Properties

        /// <summary>
        /// The provider's scope: the parsers of parser references, the validators and the SQL
        /// contexts are resolved from it.
        /// </summary>
        public ILifetimeScope Container { get; }

        public string ConnectionString { get; set; }

        public string Name { get; set; }

        public Guid UniqueId { get; } = Guid.NewGuid();

        private IOrgDataSession Session => _session ?? throw new NoOpenDatabaseException();

        private Database Database => Session.OrgDbSession;

        #endregion

        #region Session

        /// <summary>
        /// Opens the database as the user; returns 0 or the OrgDb error (OrgDataErrorCodes). A
        /// licence type asks the database whether its licence holds that feature.
        /// </summary>
        public int Open(string username, string password, string licenseType)
        {
            _session?.Close();
            _session = null;

            var session = new OrgDataSession();
            try
            {
                session.Open(_odbPath, username, password);
            }
            catch (COMException ex)
            {
                _logger.Warn("FAILED opening '{0}' as '{1}': {2}", _odbPath, username, ex.Message);
                return ex.ErrorCode & 0xFFFF;
            }

            if (!string.IsNullOrEmpty(licenseType) && !session.OrgDbSession.get_LicenseHasFeature(licenseType))
            {
                _logger.Warn("The licence of '{0}' does not hold '{1}'.", _odbPath, licenseType);
                session.Close();
                return (int)OrgDataErrorCodes.ErrorLicenseFeatureMissing;
            }

            _session = session;
            return (int)OrgDataErrorCodes.ErrorOk;
        }

        public bool TryOpen(string username, string password) => Open(username, password, null) == (int)OrgDataErrorCodes.ErrorOk;

        public void Dispose()
        {
            _session?.Close();
            _session = null;
            Container.Dispose();
        }

        #endregion

        #region Lists

        public IListQueryResult<T> GetList<T>(string oid, int count, IEnumerable<string> fieldNames) where T : class, IOrgDataIdentification
        {
            var table = OpenTable(typeof(T));
            MoveTo(table, oid);
            return ReadPage<T>(table, count, fieldNames, 0);
        }

        /// <summary>
        /// The page after skipPages pages of count entries, counted from oid (from the top when there is none).
        /// </summary>
        public IListQueryResult<T> GetListByPosition<T>(int skipPages, int count, string oid, IEnumerable<string> fieldNames) where T : class, IOrgDataIdentification
        {
            var table = OpenTable(typeof(T));
            MoveTo(table, oid);
            var skip = Math.Max(0, skipPages) * Math.Max(0, count);
            if (skip > 0)
                table.Skip(skip);
            return ReadPage<T>(table, count, fieldNames, skip);
        }

        /// <summary>
        /// Orders the table by the index (the default index when none is named) and reads from oid.
        /// A negative count reads up to limit entries (all when limit is negative too).
        /// </summary>
        public IListQueryResult<T> ChangeIndex<T>(string index, string oid, int count, int limit, IEnumerable<string> fieldNames) where T : class, IOrgDataIdentification
        {
            var table = OpenTable(typeof(T));
            ActivateIndex(table, index);
            MoveTo(table, oid);
            return ReadPage<T>(table, count < 0 ? limit : count, fieldNames, 0);
        }

        public IListQueryResult<T> GetListForShortcut<T>(string shortcut, int count, string index, IEnumerable<string> fieldNames) where T : class, IOrgDataIdentification
        {
            var table = OpenTable(typeof(T));
            ActivateIndex(table, index);
            SeekKey(table, shortcut);
            return ReadPage<T>(table, count, fieldNames, 0);
        }

        /// <summary>
        /// The first letters of the column's values, for the list's letter tabs.
        /// </summary>
        public IEnumerable<string> GetListShortcuts<T>(string shortcutColumn) where T : class, IOrgDataIdentification
        {
            var table = OpenTable(typeof(T));
            if (!table.Fields.IsItem(shortcutColumn))
                throw new UnknownFieldException(shortcutColumn);

            var shortcuts = new SortedSet<string>(StringComparer.CurrentCultureIgnoreCase);
            for (table.GoTop(); !table.Eof; table.Skip(1))
            {
                var value = Convert.ToString(table.Fields[shortcutColumn].Value, CultureInfo.CurrentCulture)?.Trim();
                if (!string.IsNullOrEmpty(value))
                    shortcuts.Add(value.Substring(0, 1).ToUpper(CultureInfo.CurrentCulture));
            }

            return shortcuts.ToList();
        }

        /// <summary>
        /// The entries from the first one whose key starts with value, in the index (in every
        /// index of the table, the first that holds it, when multiIndex is set).
        /// </summary>
        public IListQueryResult<T> QuerySearchResult<T>(string index, string value, int count, bool multiIndex, IEnumerable<string> fieldnames) where T : class, IOrgDataIdentification
        {
            var table = OpenTable(typeof(T));
            var indexes = multiIndex ? table.Indexes.Cast<Index>().Select(i => i.Name).ToList() : new List<string> { index };

            var found = false;
            foreach (var name in indexes)
            {
                ActivateIndex(table, name);
                if (found = SeekKey(table, value))
                    break;
            }

            var result = ReadPage<T>(table, found ? count : 0, fieldnames, 0);
            result.Success = found;
            result.Value = value;
            return result;
        }

        public IEnumerable<T> GetAll<T>(string[] fieldNames) where T : class
        {
            var table = OpenTable(typeof(T));
            var entries = new List<T>();
            for (table.GoTop(); !table.Eof; table.Skip(1))
                entries.Add(ReadEntry<T>(table, fieldNames));
            return entries;
        }

        /// <summary>
        /// The entries of T's table that belong to the master record oid (the server shows a
        /// detail table's records of its master's current record).
        /// </summary>
        public IEnumerable<T> GetAllForOid<T, TMaster>(string oid, int count, string[] fieldNames) where T : class
        {
            var entries = new List<T>();
            if (!Guid.TryParse(oid, out var masterOid) || !OpenTable(typeof(TMaster)).FindOid(masterOid.ToStringWithBraces()))
                return entries;

            var table = OpenTable(typeof(T));
            for (table.GoTop(); !table.Eof && (count < 0 || entries.Count < count); table.Skip(1))
                entries.Add(ReadEntry<T>(table, fieldNames));
            return entries;
        }

        public IEnumerable<IOrgDataIndexDescriptor> GetIndexesFor<T>() where T : class, IOrgDataIdentification
        {
            return OpenTable(typeof(T)).Indexes.Cast<Index>()
                .Select(i => new OrgDataIndexDescriptor(i.Title, i.ParserRequest?.Expression, i.Name, i.Title))
                .ToList();
        }

        #endregion

        #region Entries

        /// <summary>
        /// The entry with the oid, or null when the table holds none.
        /// </summary>
        public T GetSingleEntry<T>(Guid oid, IEnumerable<string> fieldNames) where T : class
        {
            var table = OpenTable(typeof(T));
            return table.FindOid(oid.ToStringWithBraces()) ? ReadEntry<T>(table, fieldNames) : null;
        }

        public T GetNewRecord<T>(IEnumerable<string> fieldNames) where T : class
        {
            var entry = Create<T>();
            var aware = (IOrgDbAware)entry;
            aware.InitializeNew(fieldNames ?? aware.FieldNames, OpenTable(typeof(T)), this);
            return entry;
        }

        /// <summary>
        /// Inserts an entry without oid, writes one with oid; an oid that the table does not hold
        /// (a deleted record) is refused with ErrorObjectNotFound.
        /// </summary>
        public IDataOperationResult Save<T>(T entity) where T : class, IOrgDataIdentification
        {
            var table = OpenTable(typeof(T));
            var result = new DataOperationResult();

            if (entity.Oid != Guid.Empty && !table.FindOid(entity.Oid.ToStringWithBraces()))
            {
                result.Errors.Add(new DataOperationError
                {
                    ComError = (int)OrgDataErrorCodes.ErrorObjectNotFound,
                    Tablename = table.Name,
                    Message = $"The record '{entity.Oid}' does not exist in table '{table.Name}'."
                });
                return result;
            }

            return ((IOrgDbAware)entity).Save<T>(Database, table, result);
        }

        public void Delete<T>(string soid) where T : class, IOrgDataIdentification => Delete<T>(Guid.Parse(soid));

        public void Delete<T>(T entry) where T : class, IOrgDataIdentification => Delete<T>(entry.Oid);

        public void Delete<T>(Guid oid) where T : class, IOrgDataIdentification
        {
            var table = OpenTable(typeof(T));
            if (!table.FindOid(oid.ToStringWithBraces()))
                throw new BraraVioDataException($"FAILED deleting! The record '{oid}' does not exist in table '{table.Name}'.");

            table.Delete();
        }

        /// <summary>
        /// The document docId in a document field of the entry (of any entry when entryId is empty), with its data and file name.
        /// </summary>
        public IOrgDataDocumentInfo GetDocument<T>(Guid entryId, Guid docId, bool keepLocalCopy = false) where T : class, IOrgDataWithDocuments
        {
            var table = OpenTable(typeof(T));
            if (entryId == Guid.Empty)
                table.GoTop();
            else if (!table.FindOid(entryId.ToStringWithBraces()))
                return null;

            for (; !table.Eof; table.Skip(1))
            {
                foreach (var field in table.Fields.Cast<Field>().Where(f => f.Type == OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_DOCUMENT))
                {
                    var info = new OrgDataDocumentInfo(field);
                    if (!info.IsValid || info.DocId != docId)
                        continue;

                    info.DocData = field.Document.ReadData(0, (int)info.DocSize) as byte[];
                    info.DownloadName = field.Document.PackedFileName;
                    return info;
                }

                if (entryId != Guid.Empty)
                    break;
            }

            return null;
        }

        #endregion

        #region Relations

        /// <summary>
        /// The tables related to T's table, each with its item expression.
        /// </summary>
        public IDictionary<string, string> GetCurrentRelations<T>()
        {
            var table = OpenTable(typeof(T));
            var relations = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            foreach (var relation in table.MasterRelations.Cast<Relation>().Select(r => r.MasterTable)
                         .Concat(table.DetailRelations.Cast<Relation>().Select(r => r.DetailTable)))
            {
                relations[relation.Name] = relation.Properties.IsItem("ItemExpression") ? Convert.ToString(relation.Properties["ItemExpression"].Value) : null;
            }

            return relations;
        }

        /// <summary>
        /// For each related table (name and display expression), its current record with the
        /// expression evaluated, after T's table moved to oid (its current record when null).
        /// </summary>
        public IEnumerable<IRelationsResult> GetCurrentRelationsResolved<T>(IDictionary<string, string> relations, string oid = null)
        {
            var table = OpenTable(typeof(T));
            if (Guid.TryParse(oid, out var recordOid))
                table.FindOid(recordOid.ToStringWithBraces());

            var results = new List<IRelationsResult>();
            foreach (var relation in relations ?? GetCurrentRelations<T>())
            {
                if (!Database.Tables.IsItem(relation.Key))
                    continue;

                var related = Database.Tables[relation.Key];
                if (!related.Eof)
                    results.Add(new OrgDataRelationsResult(relation.Key, related.RecordOid, Evaluate(relation.Value), related.CanRead));
            }

            return results;
        }

        /// <summary>
        /// The value of property in the record of tableName whose keyName holds key.
        /// </summary>
        public object GetScalarValueSql<T>(string tableName, string property, string keyName, object key, bool noCache = false)
        {
            var cacheKey = string.Join("|", tableName, property, keyName, key);
            if (!noCache && _scalarCache.TryGetValue(cacheKey, out var cached))
                return cached;

            if (!Database.Tables.IsItem(tableName))
                throw new UnknownTableException(tableName);

            var table = Database.Tables[tableName];
            object value = null;
            for (table.GoTop(); !table.Eof; table.Skip(1))
            {
                if (string.Equals(Convert.ToString(table.Fields[keyName].Value, CultureInfo.InvariantCulture), Convert.ToString(key, CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase))
                {
                    value = table.Fields[property].Value;
                    break;
                }
            }

            return _scalarCache[cacheKey] = value;
        }

        public string GetTablename<T>() => TableName(typeof(T));

        #endregion

        #region Countries, persisted variables, validators

        public IEnumerable<IOrgDataCountry> GetCountries()
        {
            using (var context = Container.Resolve<IOrgDataContext>())
                return context.Countries.ToList();
        }

        public IOrgDataCountry GetCountryByIso2(string iso2Name)
        {
            using (var context = Container.Resolve<IOrgDataContext>())
                return context.Countries.FirstOrDefault(c => c.Iso2 == iso2Name);
        }

        public IOrgDataPersistedVariable PersistedVariable(string name) => new OrgDataPersistedVariable(Database.PersistVars[name]);

        public IEnumerable<object> PersistedVariableAsList(string name)
        {
            var value = Database.PersistVars[name].Value;
            return value is Array array ? array.Cast<object>().ToList() : new List<object> { value };
        }

        /// <summary>
        /// The validators of the named members, built from their fields' properties (ModelValidatorFactory).
        /// </summary>
        public IOrgDataTypeValidator GetValidator<T>(IEnumerable<string> fieldnames, CultureInfo culture) where T : IOrgDataIdentification
        {
            var table = OpenTable(typeof(T));
            var entityType = EntityType(typeof(T));
            var result = new OrgDataTypeValidator { Culture = culture, Typename = typeof(T).AssemblyQualifiedName };

            foreach (var name in fieldnames ?? Enumerable.Empty<string>())
            {
                var fieldName = entityType.GetProperty(name)?.GetCustomAttribute<OrgDbFieldNameAttribute>()?.Name ?? name;
                if (!table.Fields.IsItem(fieldName))
                    continue;

                var field = table.Fields[fieldName];
                var member = new OrgDataMemberValidator { Culture = culture, Fieldname = name, MappedFieldname = fieldName };
                foreach (var validator in _validationTypes.Select(type => ModelValidatorFactory.Create(field, type, culture, Container)).Where(v => v != null))
                    member.Validators.Add(validator);

                if (member.Validators.Any())
                    result.MemberValidators.Add(member);
            }

            return result;
        }

        #endregion

        #region Helpers

        /// <summary>
        /// The entity class for an entity interface: the class of this part that implements it
        /// first in its hierarchy (IOrgDataShortAddress: OrgDataShortAddress, not OrgDataAddress).
        /// </summary>
        internal static Type EntityType(Type type)
        {
            if (type.IsClass && !type.IsAbstract)
                return type;

            return typeof(OrgDataProvider).Assembly.GetTypes().FirstOrDefault(t => t.IsClass && !t.IsAbstract && type.IsAssignableFrom(t)
                                                                                 && (t.BaseType == null || !type.IsAssignableFrom(t.BaseType)))
                   ?? throw new UnknownTableException(type.Name, $"No entity implements '{type.FullName}'.");
        }

        private static string TableName(Type type)
            => EntityType(type).GetCustomAttribute<OrgDataTableAttribute>(true)?.Name ?? EntityType(type).GetCustomAttribute<TableAttribute>(true)?.Name ?? throw new UnknownTableException(type.Name, $"'{type.FullName}' names no table.");

        private Table OpenTable(Type type)
        {
            var name = TableName(type);
            if (!Database.Tables.IsItem(name))
                throw new UnknownTableException(name);
            return Database.Tables[name];
        }

        private T Create<T>() where T : class
            => Container.IsRegistered<T>() ? Container.Resolve<T>() : (T)Activator.CreateInstance(EntityType(typeof(T)));

        private T ReadEntry<T>(Table table, IEnumerable<string> fieldNames) where T : class
        {
            var entry = Create<T>();
            var aware = (IOrgDbAware)entry;
            aware.Initialize(Database, fieldNames ?? aware.FieldNames, table, this);
            return entry;
        }

        private ListQueryResult<T> ReadPage<T>(Table table, int count, IEnumerable<string> fieldNames, int position) where T : class, IOrgDataIdentification
        {
            var fields = fieldNames?.ToList();
            var entries = new List<T>();
            for (; !table.Eof && (count < 0 || entries.Count < count); table.Skip(1))
                entries.Add(ReadEntry<T>(table, fields));

            return new ListQueryResult<T>
            {
                CountRecords = table.RecCount,
                CurrentRecord = position,
                Index = table.Indexes.ActiveIndex?.Name,
                Oid = entries.FirstOrDefault()?.Oid.ToStringWithBraces(),
                Success = true,
                Table = table.Name,
                List = entries
            };
        }

        private static void MoveTo(Table table, string oid)
        {
            if (!Guid.TryParse(oid, out var recordOid) || recordOid == Guid.Empty || !table.FindOid(recordOid.ToStringWithBraces()))
                table.GoTop();
        }

        private static void ActivateIndex(Table table, string index)
        {
            if (string.IsNullOrEmpty(index))
                table.Indexes.ActivateDefault();
            else
                table.Indexes.SetActiveIndex(index);
        }

        /// <summary>
        /// Moves to the first record whose key in the active index starts with value.
        /// </summary>
        private static bool SeekKey(Table table, string value)
        {
            var key = table.Indexes.ActiveIndex?.ParserRequest;
            for (table.GoTop(); key != null && !table.Eof; table.Skip(1))
            {
                if (Convert.ToString(key.Evaluate(), CultureInfo.CurrentCulture).StartsWith(value ?? "", StringComparison.CurrentCultureIgnoreCase))
                    return true;
            }

            return false;
        }

        private string Evaluate(string expression)
        {
            try
            {
                return string.IsNullOrEmpty(expression) ? null : Convert.ToString(Database.Parser.CreateRequest(expression).Evaluate(), CultureInfo.CurrentCulture);
            }
            catch (COMException ex)
            {
                _logger.Warn("FAILED evaluating '{0}': {1}", expression, ex.Message);
                return null;
            }
        }

        #endregion
    }
}

/*
 * Shared base for database repositories. It keeps a current Database and Table and reads or writes
 * a field value only when that field exists. It looks up tables and creates parser requests from
 * Database, passing each resulting COM object through the COM object manager's Infuse. GetOrgRead
 * builds a read descriptor resolved from the Windsor container. Database must be set before
 * GetTable, GetParserRequest or GetOrgRead is called.
 */
using System;
using Castle.Windsor;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.Contracts.BusinessObjects.Models.Cruds;
using braraVio.Outlook.Synchronisation.Contracts.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.Contracts.Managers.Interops;

namespace braraVio.Outlook.Synchronisation.DataAccess.Repositories.BraraVio
{
    internal abstract class OrgBaseRepository : IOrgBaseRepository
    {
        protected readonly IComObjectManager _comObjectManager;
        protected readonly IWindsorContainer _container;

        protected OrgBaseRepository(IWindsorContainer container, IComObjectManager comObjectManager)
        {
            _container = container;
            _comObjectManager = comObjectManager;
        }

        public virtual Database Database { get; set; }
        public virtual Table Table { get; set; }

        public virtual object GetFieldValue(Table table, string fieldName)
        {
            // Returns null both when the field is missing and when its value is null, so callers
            // cannot tell these two cases apart.
            if (table.Fields.IsItem(fieldName))
                return table.Fields[fieldName].Value;
            return null;
        }

        public virtual bool SetFieldValue(Table table, string fieldName, object value)
        {
            // A missing field returns false and writes nothing, rather than throwing.
            if (table.Fields.IsItem(fieldName))
            {
                table.Fields[fieldName].Value = value;
                return true;
            }

            return false;
        }

        public virtual Table GetTable(string tableName)
        {
            Tables tables = Database.Tables;
            return _comObjectManager.Infuse<Table>(tables[tableName]);
        }

        protected virtual ParserRequest GetParserRequest(string expression)
        {
            Parser parser = Database.Parser;
            return _comObjectManager.Infuse<ParserRequest>(parser.CreateRequest(expression));
        }

        /// <summary>
        /// args[0] names the table to read unless a table is passed in. The remaining args are not
        /// used here; callers reuse the same array for their filter builders.
        /// </summary>
        protected virtual IOrgRead GetOrgRead(Table table = null, params string[] args)
        {
            if (args == null) throw new ArgumentNullException(nameof(args));
            if (Database == null) throw new NullReferenceException(nameof(Database));
            // args[0] must be non-empty even when a table is supplied. An empty args array fails
            // here with an index error before this check can run.
            if (string.IsNullOrEmpty(args[0])) throw new ArgumentNullException(nameof(args));
            Table readTable = table ?? GetTable(args[0]);


            IOrgRead orgRead = _container.Resolve<IOrgRead>();
            orgRead.Table = readTable;
            // Each read built here starts with Count -1 and the same three value-format flags;
            // callers then fill in Fields and Filter.
            orgRead.Count = -1;
            orgRead.Options = OrgDbGetValuesEnum.DB_GETVALUES_MEMOSASSTRING |
                              OrgDbGetValuesEnum.DB_GETVALUES_TRIMMED |
                              OrgDbGetValuesEnum.DB_GETVALUES_ISO_8601;
            return orgRead;
        }
    }
}

// Stand-in for the OrgDb coclass DatabaseClass: one open XML database file with its users,
// tables, properties, persisted variables, tenants and relations, and one transaction at a time.
// Licence questions answer "not licensed": the file holds no licences and none can be set.
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace braraVio.Interop.DbServer
{
    public partial class DatabaseClass : Database
    {
        internal OrgDbFile File;
        private UserImpl _user;

        public void Open(string bstrFileName, string bstrUserName, string bstrPassword, OrgDbOpenEnum Options = OrgDbOpenEnum.ORGDB_OPEN_NORMAL)
        {
            if (!System.IO.File.Exists(bstrFileName)) throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_FILENOTFOUND, "Database file not found: " + bstrFileName);
            var file = new OrgDbFile(bstrFileName);
            var user = OrgDbFile.Named(file.Section("users"), "user", bstrUserName);
            if (user == null) throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_INVALIDUSERNAME, "Unknown user: " + bstrUserName);
            if (((string)user.Attribute("password") ?? "") != (bstrPassword ?? "")) throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_WRONGPASSWORD, "Wrong password");
            File = file;
            OpenOptions = Options;
            _user = new UserImpl(this, user);
        }

        private OrgDbFile Db => File ?? throw new InvalidOperationException("The database is not open.");

        public void Close() { File?.Rollback(); File = null; }
        public Database NewSession(OrgDbNewSessionEnum Options = OrgDbNewSessionEnum.ORGDB_NEWSESSION_NORMAL)
            => new DatabaseClass { File = Db, OpenOptions = OpenOptions, _user = _user };

        public void BeginTransaction(OrgDbTransactionTypesEnum XType = OrgDbTransactionTypesEnum.ORGDB_XTYPE_ALL) => Db.Begin();
        public void Commit(OrgDbTransactionTypesEnum XType = OrgDbTransactionTypesEnum.ORGDB_XTYPE_ALL) => Db.Commit();
        public void Rollback(OrgDbTransactionTypesEnum XType = OrgDbTransactionTypesEnum.ORGDB_XTYPE_ALL) => Db.Rollback();
        public Access get_Access(OrgDbTransactionTypesEnum XType = OrgDbTransactionTypesEnum.ORGDB_XTYPE_ALL) => new AccessClass(this);
        public bool get_Transacting(OrgDbTransactionTypesEnum XType = OrgDbTransactionTypesEnum.ORGDB_XTYPE_ALL) => Db.Transacting;

        public string FileName => Db.Path;
        public OrgDbOpenEnum OpenOptions { get; private set; }
        // A file with tableType="SQL" on its root stands for a database whose tables are in SQL Server.
        public OrgDbTableTypesEnum TableType
        {
            get => (string)Db.Root.Attribute("tableType") == "SQL" ? OrgDbTableTypesEnum.ORGDB_TABLETYPE_SQL : OrgDbTableTypesEnum.ORGDB_TABLETYPE_KS;
            set { Db.Root.SetAttributeValue("tableType", value == OrgDbTableTypesEnum.ORGDB_TABLETYPE_SQL ? "SQL" : null); Db.Changed(); }
        }
        public string ConnectionString
        {
            get => (string)Db.Root.Attribute("connectionString") ?? "";
            set { Db.Root.SetAttributeValue("connectionString", value); Db.Changed(); }
        }
        public string get_DisplayName(OrgDbDisplayNameEnum Options = OrgDbDisplayNameEnum.ORGDB_DISPLAYNAME_NORMAL) => Path.GetFileNameWithoutExtension(Db.Path);

        public Tables Tables => new TablesImpl(this);
        public Properties Properties => new PropertiesImpl(Db, Db.Section("properties"));
        public Users Users => new UsersImpl(this, _user);
        public Parser Parser => new ParserImpl(this);
        public PersistVars PersistVars => new PersistVarsImpl(this);
        public Tenants Tenants => new TenantsImpl(this);
        public Relations Relations => new RelationsImpl(this);
        public Documents Documents => new DocumentsImpl();

        // Licence server: there are no licences and every feature question answers "not licensed".
        public Licenses Licenses => new LicensesImpl(this);
        public bool get_LicenseHasFeature(string bstrFeatureCode) => false;
    }

    // Stand-in for the OrgDb coclass AccessClass: read and transaction access to a database.
    public partial class AccessClass : Access
    {
        private readonly DatabaseClass _db;
        internal AccessClass(DatabaseClass db) { _db = db; }
        public void BeginRead() { }
        public void EndRead() { }
        public void BeginTransaction(bool bLockNow = false) => _db.BeginTransaction();
        public void Commit() => _db.Commit();
        public void Rollback() => _db.Rollback();
    }
}

// Stand-in for the OrgDb server coclasses ServerClass and VersionIndependentServerClass: they open
// an XML database file through DatabaseClass. The server is a licence server too, and refuses.
namespace braraVio.Interop.DbServer
{
    public partial class ServerClass : Server
    {
        public Database Open(string bstrFileName, string bstrUserName, string bstrPassword, OrgDbOpenEnum Options = OrgDbOpenEnum.ORGDB_OPEN_NORMAL)
        {
            var db = new DatabaseClass();
            db.Open(bstrFileName, bstrUserName, bstrPassword, Options);
            return db;
        }

        public Database NewDatabaseSession(Database pDatabase, OrgDbNewSessionEnum Options = OrgDbNewSessionEnum.ORGDB_NEWSESSION_NORMAL) => pDatabase.NewSession(Options);

        // The version in the server's own form (major.minor.build), as the callers read it. It is
        // fixed: no setting changes which of the callers' version-dependent licence rules apply.
        public string Version => "5.2.0";
    }

    public partial class VersionIndependentServerClass : VersionIndependentServer
    {
        public object Open(string bstrFileName, string bstrUserName, string bstrPassword, OrgDbOpenEnum Options = OrgDbOpenEnum.ORGDB_OPEN_NORMAL)
            => new ServerClass().Open(bstrFileName, bstrUserName, bstrPassword, Options);

        public string Version => "OrgDb stand-in";
    }
}

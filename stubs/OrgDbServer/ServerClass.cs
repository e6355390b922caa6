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
        // fixed at 4.0, where every version-dependent licence rule of the callers still asks for its
        // licence (101 up to 4.0, 084 below 5.2, 079 below 7.0); no setting changes it.
        public string Version => "4.0.0";
    }

    public partial class VersionIndependentServerClass : VersionIndependentServer
    {
        public object Open(string bstrFileName, string bstrUserName, string bstrPassword, OrgDbOpenEnum Options = OrgDbOpenEnum.ORGDB_OPEN_NORMAL)
            => new ServerClass().Open(bstrFileName, bstrUserName, bstrPassword, Options);

        public string Version => "OrgDb stand-in";
    }
}

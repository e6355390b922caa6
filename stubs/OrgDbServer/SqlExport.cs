// Stand-in for the OrgDb server's members that the SQL export engine (003) reads: an index's display
// name, and the server's version read through the version-independent interface, which the server
// object answers as well.
namespace braraVio.Interop.DbServer
{
    internal sealed partial class IndexImpl
    {
        public string get_DisplayName(OrgDbDisplayNameEnum Options = OrgDbDisplayNameEnum.ORGDB_DISPLAYNAME_NORMAL) => ((Index)this).Title;
    }

    public partial class ServerClass : _VersionIndependentServer
    {
        object _VersionIndependentServer.Open(string bstrFileName, string bstrUserName, string bstrPassword, OrgDbOpenEnum Options)
            => Open(bstrFileName, bstrUserName, bstrPassword, Options);
    }
}

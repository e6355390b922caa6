// Stand-in for the OrgDb server's members that the telephony client 101 calls beyond the rest of
// the stand-in: every session of the stand-in's file may read and write it (DatabaseClass), and
// refreshing a property collection reads nothing anew, as the stand-in reads the file live.
namespace braraVio.Interop.DbServer
{
    public partial class DatabaseClass
    {
        public bool CanRead => true;

        public bool CanWrite => true;
    }

    internal sealed partial class PropertiesImpl
    {
        public void Refresh()
        {
        }
    }
}

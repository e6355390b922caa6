/*
 * Gives Table a helper that loads its default record into Record, using a release pool.
 */
using braraVio.Interop.DbServer;

namespace braraVio.ePost.Contracts
{
    public static class TableExtensions
    {
        public static void CreateRecord(this Table table)
        {
            // Disposing the pool drains it, releasing any registered COM object after Record is
            // assigned.
            using (var pool = new ComReleasePool())
            {
                System.Array nr = pool.Infuse(table.get_DefaultRecord(false));
                table.Record = nr;
            }
        }
    }
}

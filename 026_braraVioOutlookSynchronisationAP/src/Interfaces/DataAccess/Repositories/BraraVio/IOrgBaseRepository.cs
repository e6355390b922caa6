/*
 * Repository contract that exposes a settable interop Database and a settable Table from that data
 * layer.
 */
using braraVio.Interop.Data;
using braraVio.Interop.DbServer;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio
{
    public interface IOrgBaseRepository
    {
        Database Database { get; set; }

        Table Table { get; set; }
    }
}

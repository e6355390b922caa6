/*
 * Declares the dual COM interface for initializing the logging service with a database, then
 * querying add-on log levels and the log file format.
 */
using braraVio.Interop.DbServer;
using System.Runtime.InteropServices;

namespace braraVio.Shared.Logging.DbService.Interop
{
    [ComVisible(true)]
    [Guid("CBA57FFA-D64D-4896-8672-BDF02EF7A693")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IBraravioService
    {
        void Initialize(Database database);
        bool TryToGetPresetAddOnLogLevel(string addOnName, out string? addOnLogLevel);
        string GetLogFileFormat();
    }
}

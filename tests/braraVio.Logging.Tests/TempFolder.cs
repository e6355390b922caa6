/*
 * Creates a uniquely named directory under the system temp path and, on dispose, deletes it with
 * its contents, ignoring IOException.
 */
using System;
using System.IO;

namespace braraVio.Logging.Tests;

internal sealed class TempFolder : IDisposable
{
    public string Path { get; } = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "braraVioLoggingTests", Guid.NewGuid().ToString("N"));

    public TempFolder() => Directory.CreateDirectory(Path);

    public void Dispose()
    {
        try { Directory.Delete(Path, true); } catch (IOException) { }
    }
}

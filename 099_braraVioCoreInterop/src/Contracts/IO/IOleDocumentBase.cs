using System;

namespace braraVio.Core.Interop.Contracts.IO
{
    /// <summary>
    /// An OLE document (embedded or packed file) read from a document field of the legacy database.
    /// </summary>
    public interface IOleDocumentBase : IDisposable
    {
        string Extension { get; }

        long Length { get; }

        bool Open(string filepath);

        bool SaveToFile(string targetFilepath);
    }
}

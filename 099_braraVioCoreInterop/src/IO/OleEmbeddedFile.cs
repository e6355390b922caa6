using STATSTG = System.Runtime.InteropServices.ComTypes.STATSTG;
using System;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Threading.Tasks;

using braraVio.Common.Diagnostics;
using braraVio.Common.Interop;
using braraVio.Common.Interop.Utilities;
using braraVio.Core.Interop.IO.Model;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Core.Interop.IO
{
  /// <summary>
  /// A embedded file manager.
  /// </summary>
  public class OleEmbeddedFile : OleDocumentBase, IDisposable, IAsyncDisposable
  {
    private bool _isDisposed;

    /// <summary>
    /// Initializes a new instance of the <see cref="OleEmbeddedFile" /> class.
    /// </summary>
    /// <param name="documentInfo">The document info.</param>
    public OleEmbeddedFile(IDocumentInfo documentInfo) : base(documentInfo)
    {
    }

    /// <summary>
    /// Called by both Open() overloads. Specific code can be set
    /// to override for the distinct overloads.
    /// </summary>
    public override bool Open(string filepath)
    {
      // The path is stored before opening, because SaveToFile reopens the file from SourceFilepath
      // instead of keeping the storage alive.
      SourceFilepath = filepath;

      NativeMethods.IStorage storage = null;
      try
      {
        // http://www.codeproject.com/KB/cpp/olefilestructure.aspx

        storage = ComUtilities.StgOpenStorage(SourceFilepath, null, GetStorageAccess(true), IntPtr.Zero, 0);


        // http://msdn.microsoft.com/en-us/library/aa912331.aspx
        
        LoadStorage(storage);


        STATSTG section;
        // A file with no mapped storage name makes Open throw instead of returning false.
        if (!AnalyzeStorageType(storage, out section)) throw new InvalidOperationException();

        // the content marker
        ContentSection = section;

        // True only when the mapped content type produced an extension.
        return !string.IsNullOrEmpty(Extension);
      }
      finally
      {
        if (storage != null)
        {
          // The storage is released on every path, so later reads must reopen it from
          // SourceFilepath.
          Marshal.FinalReleaseComObject(storage);
          storage = null;
        }
      }
    }


    /// <summary>
    /// Dumps current document to different <paramref name="targetFilepath" />.
    /// </summary>
    /// <param name="targetFilepath">The target filepath.</param>
    /// <returns><c>true</c> if the save succeeds.</returns>
    public override bool SaveToFile(string targetFilepath)
    {
      // https://stackoverflow.com/questions/17197796/convert-ole-package-to-regular-file
      targetFilepath = Guard.ArgumentNotNull(targetFilepath, "targetFilepath").Trim();

      NativeMethods.IStorage storage = null;
      IStream stream = null;

      var pointer = IntPtr.Zero;

      try
      {
       // https://www.codeproject.com/articles/10621/storagecompoundfile-interoperability-basic-storage


        storage = ComUtilities.StgOpenStorage(SourceFilepath, null, GetStorageAccess(true), IntPtr.Zero, 0);
        // ContentSection must describe a stream, which means Open has to have run successfully
        // first.
        if (ContentSection.type != 2) throw new InvalidOperationException();

        stream = storage.OpenStream(ContentSection.pwcsName, IntPtr.Zero, NativeMethods.STGM.Read | NativeMethods.STGM.ShareExclusive, 0);

        if (stream == null) throw new FileNotFoundException();

        // The file is deleted first because FileMode.CreateNew below throws if the target already
        // exists.
        if (File.Exists(targetFilepath)) File.Delete(targetFilepath);

        // for the import process we need the local filepath to be set
        LocalFilepath = targetFilepath;


        using (var localStream = new FileStream(targetFilepath, FileMode.CreateNew, FileAccess.Write, FileShare.None))
        {
          pointer = Marshal.AllocHGlobal(sizeof(int));

          // TotalSize is reset before copying, so after the save it holds exactly the number of
          // bytes written this time.
          DocumentInfo.TotalSize = 0;
          do
          {
            var buffer = new byte[4096];
            stream.Read(buffer, 4096, pointer);  // reading 4096 bytes (4kb), may cause issues with the ASYNC implementation

            var bytesRead = Marshal.ReadInt32(pointer);
            // A read that returns zero bytes marks the end of the stream.
            if (bytesRead <= 0)
              break;

            localStream.Write(buffer, 0, bytesRead);
            // Each chunk is flushed synchronously before the next write.
            localStream.Flush();

            DocumentInfo.TotalSize += bytesRead;
          }
          while (true);


          localStream.Close();
          
          return true;
        }
      }
      finally
      {
        if (stream != null)
        {
          Marshal.FinalReleaseComObject(stream);
          stream = null;
        }

        if (storage != null)
        {
          Marshal.FinalReleaseComObject(storage);
          storage = null;
        }

        // FreeHGlobal accepts IntPtr.Zero, so this is harmless when the failure happened before
        // the allocation.
        Marshal.FreeHGlobal(pointer);
      }
    }


    /// <summary>
    /// Returns the extension [if captured] when analyzing the given
    /// <paramref name="statStg"/>.
    /// </summary>
    /// <param name="storage">The storage.</param>
    /// <param name="statStg">The stat.</param>
    /// <returns>The extension or <c>null</c>.</returns>
    private static string AnalyzeOfficeElement(NativeMethods.IStorage storage, STATSTG statStg)
    {
      // The byte-array allocation and the int cast below require the size to be between 0 and
      // int.MaxValue.
      if (statStg.cbSize < 0 || statStg.cbSize > int.MaxValue) throw new IndexOutOfRangeException("Size is too large for this operation");

      var stream = storage.OpenStream(statStg.pwcsName, IntPtr.Zero, NativeMethods.STGM.Read | NativeMethods.STGM.ShareExclusive, 0); // http://msdn.microsoft.com/en-us/library/windows/desktop/aa380043(v=vs.85).aspx

      var buffer = new byte[statStg.cbSize];

      stream.Read(buffer, (int)statStg.cbSize, IntPtr.Zero);

      stream.ReleaseIfComObject();

      using (new MemoryStream(buffer))
      {
        // The buffer is read but not parsed, so this method always returns null. As a result, the
        // ".office" path in AnalyzeStorageType always reports failure.
        return null;
      }
    }



    /// <summary>
    /// Tries to identify the main document node and validates against crafted logic
    /// the extension that this document may have or not.
    /// </summary>
    /// <param name="storage">The storage.</param>
    /// <param name="section"></param>
    /// <returns><c>true</c> if the detection succeeds otherwise <c>false</c>.</returns>
    private bool AnalyzeStorageType(NativeMethods.IStorage storage, out STATSTG section)
    {
      // https://docs.microsoft.com/en-us/windows/win32/stg/simple-structured-storage-model-examples?redirectedfrom=MSDN
      // https://docs.microsoft.com/en-us/windows/win32/stg/simple-structured-storage-clean-up#releasing-references
      // [Enumerating the IStorage Subelements]


      var stat = new STATSTG[1];      
      storage.EnumElements(0, IntPtr.Zero, 0, out var element);
      // A nonzero HRESULT, which includes S_FALSE when no more elements remain, ends the loop.
      while (element.Next(1, stat, out var _) == 0)
      {
        // An element type of 0 is not a valid type, so it is treated as the end of the
        // enumeration.
        if (stat[0].type == 0) break;

        // http://msdn.microsoft.com/en-us/library/ff534820.aspx
        var storageTypeMapping = StorageTypeMap.FirstOrDefault(p => p.Name == stat[0].pwcsName);
        if (storageTypeMapping != null)
        {
          // The section is assigned as soon as a name matches, even if that mapping's extension is
          // handled by neither case below.
          section = stat[0];

          switch (storageTypeMapping.Extension)
          {
            case ".office":
              Extension = AnalyzeOfficeElement(storage, stat[0]);
              Length = stat[0].cbSize;
              return !string.IsNullOrEmpty(Extension);

            case ".pdf":
              Extension = storageTypeMapping.Extension;
              Length = stat[0].cbSize;
              return true;
          }
        }
      }

      // Out parameters must be assigned on every path, so an empty descriptor is returned when
      // nothing matched.
      section = new STATSTG();
      return false;
    }




    public void SaveStreamToFile(NativeMethods.IStorage storage, string name, long size, string filename)
    {

      // prep storage
      var stream = storage.OpenStream(name, IntPtr.Zero, NativeMethods.STGM.Read | NativeMethods.STGM.ShareExclusive, 0); // http://msdn.microsoft.com/en-us/library/windows/desktop/aa380043(v=vs.85).aspx

      // http://msdn.microsoft.com/en-us/library/system.io.file.create.aspx
      try
      {
        if (File.Exists(filename)) File.Delete(filename);


        // FileMode.Create would already truncate the file, so deleting it first is not required.
        using (var fh = new FileStream(filename, FileMode.Create, FileAccess.Write, FileShare.Read))
        {
          var buffer = new byte[size];

          // The whole stream is read in one call, so the size must fit in Int32 and be held
          // entirely in memory.
          stream.Read(buffer, (int)size, IntPtr.Zero);

          fh.WriteAsync(buffer, 0, (int)size).Wait();

        }
      }
      finally
      {
        if (stream != null)
        {
          stream.ReleaseIfComObject();
        }
      }
    }



    public async Task SaveStreamToFileAsync(NativeMethods.IStorage storage, string name, long size, string filename)
    {
      // prep storage
      var stream = storage.OpenStream(name, IntPtr.Zero, NativeMethods.STGM.Read | NativeMethods.STGM.ShareExclusive, 0);
      var pointer = IntPtr.Zero;

      try
      {
        using (var fileStream = new FileStream(filename, FileMode.Create, FileAccess.Write, FileShare.Read))
        {
          var buffer = new byte[4096];
          pointer = Marshal.AllocHGlobal(sizeof(int));
          int bytesRead;
          do
          {
            stream.Read(buffer, 4096, pointer);
            bytesRead = Marshal.ReadInt32(pointer);
            // The last pass writes zero bytes before the loop ends, which has no effect on the
            // file.
            await fileStream.WriteAsync(buffer, 0, bytesRead);
          }
          while (bytesRead > 0);
        }
      }
      finally
      {
        stream?.ReleaseIfComObject();
        Marshal.FreeHGlobal(pointer);
      }
    }


    #region IDisposable

    public void Dispose()
    {
      // Base disposal runs first, because it releases the statistics that this class populates.
      base.Dispose();
      Dispose(true);

      // This object will be cleaned up by the Dispose method.
      // Therefore, you should call GC.SupressFinalize to
      // take this object off the finalization queue
      // and prevent finalization code for this object
      // from executing a second time.
      GC.SuppressFinalize(this);
    }

    private void Dispose(bool disposing)
    {
      // Check to see if Dispose has already been called.
      if (!_isDisposed)
      {
        // Indicate that the instance has been disposed.
        _isDisposed = true;
      }
    }


    /// <summary>
    /// Performs application-defined tasks asociated with freeing, releasing, or resetting
    /// unmanaged resources asynchronously.
    /// </summary>
    /// <returns>
    /// A task that represents the asynchronous dispose operation.
    /// </returns>
    public async ValueTask DisposeAsync()
    {
      await base.DisposeAsync();

      await DisposeAsyncCore();
      Dispose(false);
      // Suppress finalization.
      GC.SuppressFinalize(this);
    }

    private async ValueTask DisposeAsyncCore()
    {
    }
    #endregion IDisposable
  }
}

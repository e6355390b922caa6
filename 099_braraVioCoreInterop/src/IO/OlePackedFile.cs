using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Threading.Tasks;

using braraVio.Common.Diagnostics;
using braraVio.Common.Interop;
using braraVio.Common.Interop.Utilities;
using braraVio.Data.Contracts.Entity;
using log4net;


namespace braraVio.Core.Interop.IO
{

  /// <summary>
  /// Reads and parses an OLE file that contains any of the available
  /// file [packages].
  /// </summary>
  public class OlePackedFile : OleDocumentBase
  {
    /// <summary>
    /// List of supported file formats, used to find single file matches
    /// within content. Used in cases where we have a composite content
    /// for one media payload.
    /// </summary>
    /// <remarks>can cause issues if <code>string x!="Foo" && y!="FooBar"</code></remarks>
    private readonly IDictionary<string, byte[]> _mediaTypePatterns =
      new Dictionary<string, byte[]>
      {
        { ".jpg", new byte[] { 0xFF, 0xD8, 0xFF, 0xE0 } },
        { ".png", new byte[] { 0x89, 0x50, 0x4E, 0x47 } },
        { ".eml", new byte[] { 0x51, 0x35, 0x00, 0x00 } }
      };


    /// <summary>
    /// Kept separate from the base class's flag, which is private; this one tracks only this
    /// class's own disposal.
    /// </summary>
    private bool _isDisposed;

    private static readonly ILog _logger = LoggerExtensions.Logger(typeof(OlePackedFile));


    /// <summary>
    /// Initializes a new instance of the <see cref="OlePackedFile" /> class.
    /// </summary>
    /// <param name="documentInfo">The document info.</param>
    public OlePackedFile(IDocumentInfo documentInfo) : base(documentInfo)
    {
    }


    /// <summary>
    /// Called by both Open() overloads. Specific code can be set
    /// to override for the distinct overloads.
    /// </summary>
    public override bool Open(string filepath)
    {
      SourceFilepath = filepath;

      NativeMethods.IStorage storage = null;
      try
      {
        storage = ComUtilities.StgOpenStorage(SourceFilepath, null, GetStorageAccess(true), IntPtr.Zero, 0);

        LoadStorage(storage);

        Extension = GetMediaExtension(storage);

        // True only if a filename with an extension could be read from the native stream.
        return !string.IsNullOrEmpty(Extension);
      }
      finally
      {
        if (storage != null)
        {
          storage.ReleaseIfComObject();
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
      targetFilepath = Guard.ArgumentNotNull(targetFilepath, "targetFilepath").Trim();

      // ContentSection is set by GetMediaExtension during Open, and type 2 means a stream.
      if (ContentSection.type != 2) throw new InvalidOperationException();     // should not occur, just in case

      LocalFilepath = targetFilepath;

      // Removed first because SaveAll and SaveWithLength open the target with FileMode.CreateNew.
      if (File.Exists(targetFilepath)) File.Delete(targetFilepath);


      NativeMethods.IStorage storage = null;
      IStream stream = null;
      var pointer = Marshal.AllocHGlobal(sizeof(int));

      try
      {
        storage = ComUtilities.StgOpenStorage(SourceFilepath, null, GetStorageAccess(true), IntPtr.Zero, 0);
        stream = storage.OpenStream(ContentSection.pwcsName, IntPtr.Zero, NativeMethods.STGM.Read | NativeMethods.STGM.ShareExclusive, 0);

        if (stream == null) throw new FileNotFoundException();


        var matchingMediaType = _mediaTypePatterns.FirstOrDefault(p => p.Key == Extension);
        // An extension with no registered byte pattern is copied whole, starting from the current
        // stream position.
        if (matchingMediaType.Key == null)
        {
          // what if we have been unable to match the extension against registered types
          // try to find the pattern by reading the first 512 bytes
          return SaveAll(targetFilepath, stream);
        }


        var cb = ContentSection.cbSize;
        // Only the first 4096 bytes at most are searched for the signature.
        var length = Math.Min(cb, 4096L);
        var cbuf = new byte[length]; // have static 4096 chunk
        stream.Read(cbuf, (int)length, pointer);

        var matchingBytePosition = SearchBinaryPatternInArray(cbuf, matchingMediaType.Value);
        if (matchingBytePosition == -1) return false;

        // Any match, including one at position 0, needs a seek, because the 4096-byte read above
        // has already moved the stream forward past the signature.
        // seek to the given byte location
        stream.Seek(matchingBytePosition, (int)SeekOrigin.Begin, IntPtr.Zero);

        // For example, a content size of 10000 with the signature at 38 leaves 9962 bytes to copy
        // from the signature onward.
        cb = cb - matchingBytePosition;

        // now we only Read the amount of bytes in the document where this thing
        // should be found, otherwise we try to load something like  a 10+mb image
        return SaveWithLength(targetFilepath, matchingBytePosition, (int)cb, stream);
      }
      catch (Exception e)
      {
        _logger.Error(e, $"FAILED saving file '{targetFilepath}'");

        throw;
      }
      finally
      {
        if (stream != null)
        {
          stream.ReleaseIfComObject();
        }
        // Setting the locals to null has no effect on the release calls above; it only clears the
        // local references.
        stream = null;

        if (storage != null)
        {
          storage.ReleaseIfComObject();
        }
        storage = null;

        Marshal.FreeHGlobal(pointer);
        pointer = IntPtr.Zero;
      }
    }


    /// <summary>
    /// Extracts some special values from the <paramref name="storage" /> and determines
    /// the matching extension
    /// </summary>
    /// <param name="storage">The storage.</param>
    private string GetMediaExtension(NativeMethods.IStorage storage)
    {
      // Compound-file names may begin with a control character, so the escaped form is compared
      // instead. If no stream matches, the default entry has an empty descriptor, and OpenStream
      // receives a null name.
      var statStg = StreamStatistics.FirstOrDefault(p => EscapeStorageName(p.Key).Equals("#x01Ole10Native"));

      ContentSection = statStg.Value;
      var stream = storage.OpenStream(ContentSection.pwcsName, IntPtr.Zero, NativeMethods.STGM.Read | NativeMethods.STGM.ShareExclusive, 0);

      try
      {

        // this should match to the final complete path of the file system,
        // [improbable, but possible there are exceptions], the next several
        // chars count this amount to the full path, usually something like 0x27 for images
        // using simple structured storage model alike

        // the first indicator should be 0x00, followed by an indicator for the length of the filepath
        // and then we should proceed with reading until we find the first printable character
        // again. Web
        // examples for files we stored seem to prove this assumption
        SkipBytesInStream(stream, 2);

        // here comes the length of the following string element ...
        var length = ReadToNextString(stream); // we can safely ignore this here ...

        // ... and here is the name of the file
        var path = $"{length}{ReadStringFromStream(stream)}"; // read chars until we reach the first \0 ?

        // let's get the extension from the path
        if (string.IsNullOrEmpty(path)) return null;
        // Path.GetExtension includes the leading dot, which is needed to match the keys in
        // _mediaTypePatterns such as ".jpg".
        DocumentInfo.Extension = Path.GetExtension(path);
        DocumentInfo.Name = Path.GetFileName(path);

        return DocumentInfo.Extension;
      }
      finally
      {
        if (stream != null)
        {
          stream.ReleaseIfComObject();
        }
        stream = null;
      }
    }

    /// <summary>
    /// Loops through the stream until EOS is detected.
    /// </summary>
    /// <param name="targetFilepath">The target filepath.</param>
    /// <param name="stream">The stream.</param>
    private bool SaveAll(string targetFilepath, IStream stream)
    {
      // Throws if the target still exists, so the caller must delete it first.
      using (var localStream = new FileStream(targetFilepath, FileMode.CreateNew, FileAccess.Write, FileShare.None))
      {
        var pointer = Marshal.AllocHGlobal(sizeof(int));
        DocumentInfo.TotalSize = 0;

        try
        {
          do
          {
            var buffer = new byte[4096];
            stream.Read(buffer, 4096, pointer); // reading 4096 bytes (4kb), may cause issues with the ASYNC implementation

            var bytesRead = Marshal.ReadInt32(pointer);
            // A read that returns zero bytes marks the end of the stream; there is no length limit
            // on this copy.
            if (bytesRead <= 0) break;

            localStream.Write(buffer, 0, bytesRead);
            localStream.Flush();

            DocumentInfo.TotalSize += bytesRead;
          }
          while (true);

          return true;
        }
        catch (Exception e)
        {
          _logger.Error(e, $"FAILED saving file '{targetFilepath}'");

          throw;
        }
        finally
        {
          // Closing here is redundant with the using block, but it keeps the disposal order
          // explicit before the pointer is freed.
          localStream.Close();
          Marshal.FreeHGlobal(pointer);
        }
      }
    }



    /// <summary>
    /// Loops through the stream until <paramref name="bytesToRead" /> reaches <c>0</c>.
    /// </summary>
    /// <param name="targetFilepath">The target filepath.</param>
    /// <param name="start"></param>
    /// <param name="bytesToRead"></param>
    /// <param name="stream">The stream.</param>
    private bool SaveWithLength(string targetFilepath, int start, int bytesToRead, IStream stream)
    {
      using (var localStream = new FileStream(targetFilepath, FileMode.CreateNew, FileAccess.Write, FileShare.None))
      {
        var pointer = Marshal.AllocHGlobal(sizeof(int));
        DocumentInfo.TotalSize = 0;

        try
        {
          do
          {
            // Each chunk is at most 4096 bytes and never more than what remains, so the copy stops
            // at the requested length.
            var numberOfBytes = Math.Min(bytesToRead, 4096); // try to use the maximum chunk size, but if the length is less than the maximum allowed, just use the length
            var buffer = new byte[numberOfBytes];

            stream.Read(buffer, numberOfBytes, pointer); // reading up to 4096 bytes (4kb), may cause issues with the ASYNC implementation

            var bytesRead = Marshal.ReadInt32(pointer);

            // Subtracting before the zero-byte check is harmless, because the loop exits on that
            // check anyway.
            bytesToRead -= bytesRead;

            if (bytesRead <= 0) break;

            localStream.Write(buffer, 0, bytesRead);
            localStream.Flush();

            DocumentInfo.TotalSize += bytesRead;
          }
          while (bytesToRead > 0);

          return true;
        }
        catch (Exception e)
        {
          _logger.Error(e, $"FAILED saving file '{targetFilepath}'");

          throw;
        }
        finally
        {
          localStream.Close();
          Marshal.FreeHGlobal(pointer);
        }
      }
    }


    #region IDisposable

    public void Dispose()
    {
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
      // DisposeAsync here does not call Dispose(false), so this class's own disposed flag stays
      // unset after asynchronous disposal.
      await base.DisposeAsync();
      await DisposeAsyncCore();
 
      // Suppress finalization.
      GC.SuppressFinalize(this);
    }

    private async ValueTask DisposeAsyncCore()
    {
    }

    #endregion IDisposable
  }
}

using STATSTG = System.Runtime.InteropServices.ComTypes.STATSTG;
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Runtime.InteropServices.ComTypes;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Text;

using TB.ComponentModel;

using braraVio.Common.Diagnostics;
using braraVio.Common.Interop;
using braraVio.Common.Interop.Utilities;
using braraVio.Core.Interop.Contracts.IO;
using braraVio.Core.Interop.IO.Model;
using braraVio.Data.Contracts.Entity;


namespace braraVio.Core.Interop.IO
{
  /// <summary>
  /// Provides common functionality across ole document implementations.
  /// </summary>
  public abstract class OleDocumentBase : IOleDocumentBase, IDisposable, IAsyncDisposable
  {
    /// <summary>
    /// Per-instance flag, so a second Dispose call skips the release loops below.
    /// </summary>
    private bool _isDisposed;

    /// <summary>
    /// Shared by all instances and filled lazily on first read of StorageTypeMap; the null check
    /// has no lock, so concurrent first reads may each load the resource and the last assignment
    /// wins.
    /// </summary>
    private static StorageTypeMap _storageTypeMap;


    /// <summary>
    /// Called by both Open() overloads. Specific code can be set
    /// to override for the distinct overloads.
    /// </summary>
    public abstract bool Open(string filepath);


    /// <summary>
    /// Dumps current document to different <paramref name="targetFilepath" />.
    /// </summary>
    /// <param name="targetFilepath">The target filepath.</param>
    /// <returns><c>true</c> if the save succeeds.</returns>
    public abstract bool SaveToFile(string targetFilepath);


    /// <summary>
    /// List of all contained streams.
    /// </summary>
    public Dictionary<string, STATSTG> StreamStatistics { get; } = new Dictionary<string, STATSTG>();

    /// <summary>
    /// List of all contained sub-storages.
    /// </summary>
    public Dictionary<string, STATSTG> SubStorageStatistics { get; } = new Dictionary<string, STATSTG>();


    /// <summary>
    /// Gets the CLSID of the file.
    /// </summary>
    public Guid ClsId { get; protected set; }


    /// <summary>
    /// Holds the primary content element's descriptor.
    /// </summary>
    protected STATSTG ContentSection { get; set; }

    /// <summary>
    /// Gets the creation date.
    /// </summary>
    public DateTime CreatedOn { get; set; }

    /// <summary>
    /// Gets the extension base on the type of object.
    /// </summary>
    public string DefaultExtension { get; protected set; }

    /// <summary>
    /// Gets the basic properties of the stored object.
    /// </summary>
    public IDocumentInfo DocumentInfo { get; protected set; }

    /// <summary>
    /// Gets the extension if one has been extracted from
    /// the source file.
    /// </summary>
    public string Extension { get; protected set; }

    /// <summary>
    /// Gets the length in bytes.
    /// </summary>
    public long Length { get; protected set; }

    /// <summary>
    /// Gets the local filepath when saved to disk.
    /// </summary>
    public string LocalFilepath { get; protected set; }

    /// <summary>
    /// Gets the last modification date.
    /// </summary>
    public DateTime ModifiedOn { get; set; }

    /// <summary>
    /// Gets the source filepath.
    /// </summary>
    public string SourceFilepath { get; protected set; }


    /// <summary>
    /// Gets the storage type mapping.
    /// </summary>
    /// <value>The storage type map.</value>
    public static IEnumerable<StorageTypeMapping> StorageTypeMap
    {
      get
      {
        if (_storageTypeMap == null)
        {
          // The resource name is built from the model type's namespace, so the embedded JSON must
          // keep sitting in that namespace under the name StorageTypeMap.json.
          _storageTypeMap = Model.StorageTypeMap.FromResource(typeof(Model.StorageTypeMap).Namespace + ".StorageTypeMap.json");
        }

        return _storageTypeMap.Entries;
      }
    }



    /// <summary>
    /// Initializes a new instance of the <see cref="OleDocumentBase" /> class.
    /// </summary>
    /// <param name="documentInfo">The document info.</param>
    protected OleDocumentBase(IDocumentInfo documentInfo)
    {
      // Stored as given with no null check; GetMediaExtension and the save loops later write
      // Extension, Name and TotalSize through it.
      DocumentInfo = documentInfo;
    }

    /// <summary>
    /// Takes a simple content storage key, and escapes
    /// all invalid characters.
    /// </summary>
    /// <param name="name">The name.</param>
    /// <returns></returns>
    protected static string EscapeStorageName(string name)
    {
      // Null maps to null, and an empty name maps to an empty string.
      if (name == null) return null;

      var sb = new StringBuilder();
      foreach (var ch in name)
      {
        // Only control characters below 32 are escaped, and every other character passes through
        // unchanged.
        if (ch < (char)32)
        {
          // The named cases run in addition to the hex form, because each break leaves only the
          // switch, so a control character yields both. For example 0x01 becomes "#x01" and '\n'
          // becomes "#n#x0A". The '#' case can never match here, since '#' is 0x23 and falls
          // outside this branch.
          switch (ch)
          {
            case '\0': sb.Append("#0"); break;
            case '\n': sb.Append("#n"); break;
            case '\r': sb.Append("#r"); break;
            case '\t': sb.Append("#t"); break;
            case '#': sb.Append("##"); break;
          }
          // Two uppercase hex digits, so 0x01 becomes "#x01"; GetMediaExtension compares against
          // exactly this form.
          sb.AppendFormat("#x{0:X02}", (Int32)ch);
        }
        else
          sb.Append(ch);
      }

      return sb.ToString();
    }


    /// <summary>
    /// Generates the STGM access flag from simple boolean flag.
    /// </summary>
    /// <param name="readOnly">if set to <c>true</c> the file will be opened for read access only.</param>
    /// <returns></returns>
    protected static NativeMethods.STGM GetStorageAccess(bool readOnly)
    {
      // Read-only opening uses ShareDenyWrite, so other readers can open the file at the same
      // time, while read-write opening takes the file exclusively.
      return !readOnly
          ? NativeMethods.STGM.ShareExclusive | NativeMethods.STGM.ReadWrite
          : NativeMethods.STGM.ShareDenyWrite | NativeMethods.STGM.Read;
    }


    /// <summary>
    /// Provides elements from a storage object indexed by its name.
    /// </summary>
    /// <param name="storage">The storage.</param>
    protected virtual void LoadStorage(NativeMethods.IStorage storage)
    {
      NativeMethods.IEnumSTATSTG enumerator = null;

      try
      {
        // The finally block releases the enumerator, and the storage stays owned by the caller.
        storage.EnumElements(0, IntPtr.Zero, 0, out enumerator);
        for (; ; )
        {
          var statStgs = new STATSTG[1];


          // http://www.microsoft.com/msdn/library/en-us/stg/stg/enumerating_storage_elements.asp?frame=true
          uint fetched;
          enumerator.Next(1, statStgs, out fetched);
          // A fetch count other than 1 is treated as the end of the enumeration.
          if (fetched != 1) break;

          var statStg = statStgs[0];
          // https://wenku.baidu.com/view/9f1a1e9afaaedd3383c4d397.html
          switch (statStg.type)
          {
            // A type value of 1 is a sub-storage and 2 is a stream; any other type is skipped.
            case 1:
              // http://stackoverflow.com/questions/579738/converting-stream-to-storage-storage-to-stream-automatically-~


              SubStorageStatistics.Add(statStg.pwcsName, statStg);
              break;

            case 2:
              // Dictionary.Add throws on a duplicate name, so calling LoadStorage twice on the
              // same instance without clearing the maps fails on the first repeated element.
              StreamStatistics.Add(statStg.pwcsName, statStg);
              break;
          }

        }
      }
      finally
      {
        if (enumerator != null)
        {
          // The final release already drops every reference, so the release call before it has no
          // extra effect on the count.
          Marshal.ReleaseComObject(enumerator);
          Marshal.FinalReleaseComObject(enumerator);
          enumerator = null;
        }
      }
    }

    /// <summary>
    /// Reads the entire stream data as byte[].
    /// </summary>
    /// <param name="storage">The storage.</param>
    /// <param name="stat">The stat.</param>
    /// <returns></returns>
    /// <exception cref="System.InvalidOperationException">STATSTG does not define a stream</exception>
    /// <exception cref="System.IndexOutOfRangeException">Size is too large for this operation</exception>
    protected static Byte[] ReadStreamToBuffer(NativeMethods.IStorage storage, STATSTG stat)
    {
      // https://wenku.baidu.com/view/9f1a1e9afaaedd3383c4d397.html

      var statElm = Guard.ArgumentNotNull(stat, nameof(stat));
      // Only stream entries can be opened with OpenStream; storages would need OpenStorage.
      if (statElm.type != 2) throw new InvalidOperationException("STATSTG does not define a stream");

      // The int cast below and the byte array both need the size to fit in Int32.
      if (statElm.cbSize > int.MaxValue) throw new IndexOutOfRangeException("Size is too large for this operation");

      return ReadStreamToBuffer(Guard.ArgumentNotNull(storage, nameof(storage)), statElm.pwcsName, (int)statElm.cbSize);
    }


    /// <summary>
    /// Reads a storage object to an in memory byte array.
    /// </summary>
    /// <param name="storage">The storage.</param>
    /// <param name="name">The name.</param>
    /// <param name="size">The size.</param>
    /// <returns></returns>
    protected static Byte[] ReadStreamToBuffer(NativeMethods.IStorage storage, string name, Int32 size)
    {
      Guard.ArgumentNotNull(storage, nameof(storage));

      IStream stream = null;
      try
      {
        // ShareExclusive is requested because compound-file streams opened inside a root storage
        // are required to use exclusive share mode.
        stream = storage.OpenStream(name, IntPtr.Zero, NativeMethods.STGM.Read | NativeMethods.STGM.ShareExclusive, 0);

        var buffer = new Byte[size];
        // The bytes-read count is not requested, so a short read leaves the tail of the buffer as
        // zeros.
        stream.Read(buffer, size, IntPtr.Zero);

        return buffer;
      }
      finally
      {
        if (stream != null)
        {
          stream.ReleaseIfComObject();
        }
      }
    }


    /// <summary>
    /// Reads <code>byte</code> values from the stream until the first \0 character is reached.
    /// </summary>
    /// <param name="stream">The stream.</param>
    public virtual string ReadStringFromStream(IStream stream)
    {
      var text = new StringBuilder();

      // Four bytes of unmanaged memory receive the bytes-read count from IStream.Read, which
      // reports it through a pointer.
      var pointer = Marshal.AllocHGlobal(sizeof(int));

      try
      {
        var @byte = new byte[1];
        do
        {
          stream.Read(@byte, 1, pointer);
          // Stops at the end of the stream as well as at the terminating zero, so text without a
          // terminator still returns what was read.
          if (Marshal.ReadInt32(pointer) <= 0) break;

          if (@byte[0] != 0)  // currently ignore text wide character
          {
            // Each byte maps to the char of the same code, so bytes above 0x7F become Latin-1
            // characters and multi-byte text is not decoded.
            text.Append(Convert.ToChar(@byte[0]));
          }

        }
        while (@byte[0] != 0);
      }
      finally
      {
        Marshal.FreeHGlobal(pointer);
      }

      return text.ToString();
    }

    /// <summary>
    /// Reads all characters until the first printable one from the stream.
    /// </summary>
    /// <param name="stream">The stream.</param>
    public virtual char ReadToNextString(IStream stream)
    {
      var chars = new byte[1];

      var pointer = Marshal.AllocHGlobal(sizeof(int));

      try
      {
        // ignore all characters that are not standard printable characters
        // see http://www.ascii-code.com
        while (chars[0] < 0x30 || chars[0] > 0x7a)
        {
          stream.Read(chars, 1, pointer);
          if (Marshal.ReadInt32(pointer) <= 0) break;
        }
      }
      finally
      {
        Marshal.FreeHGlobal(pointer);
      }

      return chars[0].To<char>();
    }


    /// <summary>
    /// Binary-searches the specified <paramref name="buffer" /> representing stream data
    /// and returns the position where the <paramref name="pattern" /> starts.
    /// </summary>
    /// <param name="buffer"></param>
    /// <param name="pattern">The pattern.</param>
    /// <param name="start">participating length from the buffer</param>
    /// <returns>The position otherwise <c>-1</c></returns>
    protected static Int32 SearchBinaryPatternInArray(byte[] buffer, byte[] pattern, int start = 0)
    {
      Guard.ArgumentNotNull(buffer, nameof(buffer));
      Guard.ArgumentNotNull(pattern, nameof(pattern));

      // Throws rather than returning -1 for an empty buffer or pattern, a pattern longer than the
      // buffer, or a start past the last possible match.
      if (buffer.Length == 0 || pattern.Length == 0 || start > buffer.Length - pattern.Length || buffer.Length < pattern.Length)
        throw new ArgumentException();


      // The search is linear, not binary, and the last candidate index is buffer.Length -
      // pattern.Length. For example, a buffer of 10 bytes and a pattern of 4 bytes checks indexes
      // 0 to 6.
      for (var i = start; i <= buffer.Length - pattern.Length; i++)
      {
        if (buffer[i] == pattern[0])
        {
          if (pattern.Length == 1)
          {
            return i;
          }
          var found = true;
          for (var n = 1; n <= pattern.Length - 1; n++)
          {
            if (buffer[i + n] != pattern[n])
            {
              found = false;
              break;
            }
          }
          if (found)
          {
            return i;
          }
        }
      }

      return -1;
    }

    /// <summary>
    /// Calls <c>Seek()</c> against the stream with origin set to <see cref="SeekOrigin.Current" />.
    /// </summary>
    /// <param name="stream"></param>
    /// <param name="count"></param>
    protected void SkipBytesInStream(IStream stream, long count)
    {
      Guard.ArgumentNotNull(stream, nameof(stream));

      // Moves relative to the current position, so the skip is cumulative with earlier reads and
      // seeks.
      stream.Seek(count, (int)SeekOrigin.Current, IntPtr.Zero);
    }


    #region IDisposable

    public void Dispose()
    {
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
        // If disposing equals true, dispose all managed
        // and unmanaged resources.
        if (disposing)
        {
          // STATSTG is a struct, so each element passed to ReleaseIfComObject is a copy of the
          // descriptor.
          if (SubStorageStatistics.Any())
          {
            foreach (var stsStg in SubStorageStatistics.Values)
            {
              stsStg.ReleaseIfComObject();
            }
          }

          if (StreamStatistics.Any())
          {
            foreach (var statStg in StreamStatistics.Values)
            {
              statStg.ReleaseIfComObject();
            }
          }

        }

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
      await DisposeAsyncCore();
        
      // Passing false skips the managed release loops, which DisposeAsyncCore has already run, and
      // only sets the disposed flag.
      Dispose(false);
      // Suppress finalization.
      GC.SuppressFinalize(this);
    }

    private async ValueTask DisposeAsyncCore()
    {
      if (SubStorageStatistics.Any())
      {
        foreach (var stsStg in SubStorageStatistics.Values)
        {
          stsStg.ReleaseIfComObject();
        }
      }

      if (StreamStatistics.Any())
      {
        foreach (var statStg in StreamStatistics.Values)
        {
          statStg.ReleaseIfComObject();
        }
      }

    }
    #endregion IDisposable
  }
}

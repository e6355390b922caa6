using System.IO;
using System.Runtime.InteropServices.ComTypes;
using System.Threading.Tasks;

namespace braraVio.Core.Interop.IO
{
  /// <summary>
  /// Wrapper for <see cref="System.IO.Stream"/> instances that are passed between managed
  /// and unmanaged objects.
  /// </summary>
  public sealed class ComStream : IStream, System.IDisposable, System.IAsyncDisposable
  {

    /// <summary>
    /// With no source stream, every member that needs one throws InvalidOperationException.
    /// </summary>
    public ComStream()
    {
    }

    public ComStream(Stream sourceStream)
    {
      _stream = sourceStream;
    }

    /// <summary>
    /// Creates a new stream object with its own seek pointer that references the same bytes as the original stream.
    /// </summary>
    /// <param name="ppstm">
    /// When this method returns, contains a reference to the clone object.
    /// </param>
    public void Clone(out IStream ppstm)
    {
      throw new System.NotSupportedException();
    }

    /// <summary>
    /// Ensures that any changes made to a stream object that is open in transacted mode are
    /// reflected in the parent storage.
    /// </summary>
    /// <param name="grfCommitFlags"></param>
    public void Commit(int grfCommitFlags)
    {
      throw new System.NotSupportedException();
    }

    /// <summary>
    /// Copies a specified number of bytes from the current seek pointer in the stream to the
    /// current seek pointer in another stream.
    /// </summary>
    /// <param name="pstm">
    /// A reference to the destination stream.
    /// </param>
    /// <param name="cb">
    /// The number of bytes to copy from the source stream.
    /// </param>
    /// <param name="pcbRead">
    /// </param>
    /// <param name="pcbWritten">
    /// </param>
    public void CopyTo(IStream pstm, long cb, System.IntPtr pcbRead, System.IntPtr pcbWritten)
    {
      throw new System.NotSupportedException();
    }

    /// <summary>
    /// Restricts access to a specified range of bytes in the stream.
    /// </summary>
    /// <param name="libOffset">
    /// The byte offset for the beginning of the range.
    /// </param>
    /// <param name="cb">
    /// The length of the range, in bytes, to restrict.
    /// </param>
    /// <param name="dwLockType">
    /// The requested restrictions on accessing the range.
    /// </param>
    public void LockRegion(long libOffset, long cb, int dwLockType)
    {
      throw new System.NotSupportedException();
    }

    /// <summary>
    /// Reads a specified number of bytes from the stream object into memory, starting at the
    /// current seek pointer
    /// </summary>
    /// <param name="buffer">
    /// The buffer into which the stream is read.
    /// </param>
    /// <param name="length">
    /// The number of bytes to read from the stream.
    /// </param>
    /// <param name="pCountRead">
    /// Receives the number of bytes that were read.
    /// </param>
    [System.Security.SecurityCritical]
    public void Read(byte[] buffer, int length, System.IntPtr pCountRead)
    {
      if (_stream == null)
        throw new System.InvalidOperationException();

      // Reads always start at offset 0 of the buffer, and the count can be lower than length at
      // the end of the stream.
      int countRead = _stream.Read(buffer, 0, length);
      // COM callers may pass a null pointer when they do not need the count, so the write-back is
      // skipped in that case.
      if (pCountRead != System.IntPtr.Zero)
      {
        System.Runtime.InteropServices.Marshal.WriteInt32(pCountRead, countRead);
      }

    }

    /// <summary>
    /// Discards all changes that have been made to a transacted stream since the last
    /// <see cref="IStream.Commit"/> call.
    /// </summary>
    public void Revert()
    {
      throw new System.NotSupportedException();
    }

    /// <summary>
    /// Changes the seek pointer to a new location.
    /// </summary>
    /// <param name="position">
    /// The displacement to be added to the location indicated by the <paramref name="start"/>
    /// parameter.
    /// </param>
    /// <param name="start">
    /// The origin for the displacement specified in <paramref name="position"/>.
    /// </param>
    /// <param name="pNewPosition">
    /// Receives the absolute value of the seek pointer.
    /// </param>
    [System.Security.SecurityCritical]
    public void Seek(long position, int start, System.IntPtr pNewPosition)
    {
      if (_stream == null)
        throw new System.InvalidOperationException();

      // This cast depends on the COM seek origins 0, 1 and 2 matching SeekOrigin Begin, Current
      // and End.
      var origin = (SeekOrigin)start;

      var newPosition = _stream.Seek(position, origin);
      if (pNewPosition != System.IntPtr.Zero)
      {
        System.Runtime.InteropServices.Marshal.WriteInt64(pNewPosition, newPosition);
      }
    }

    /// <summary>
    /// Changes the size of the stream object.
    /// </summary>
    /// <param name="newSize">
    /// The size, in bytes, to which the stream is to be changed.
    /// </param>
    public void SetSize(long newSize)
    {
      if (_stream == null)
        throw new System.InvalidOperationException();

      _stream.SetLength(newSize);
    }

    public Stream ManagedStream => _stream;

    /// <summary>
    /// Retrieves the status of the stream.
    /// </summary>
    /// <param name="pstatstg"></param>
    /// <param name="grfStatFlag"></param>
    public void Stat(out STATSTG pstatstg, int grfStatFlag)
    {
      if (_stream == null)
        throw new System.InvalidOperationException();

      // Type 2 marks a stream element; the mode starts at read-only and is widened below according
      // to what the stream allows.
      pstatstg = new STATSTG()
      {
        type = 2,
        cbSize = _stream.Length,
        grfMode = 0,  // STGM_READ
      };

      // A stream that can neither read nor write cannot be described with any access mode, so
      // IOException is thrown.
      if (_stream.CanRead && _stream.CanWrite)
        pstatstg.grfMode |= 0x00000002; //STGM.STGM_READWRITE;

      else if (_stream.CanWrite && !_stream.CanRead)
        pstatstg.grfMode |= 0x00000001; //STGM.STGM_WRITE;
      
      else if (!_stream.CanRead)
        throw new IOException();
    }

    /// <summary>
    /// Removes the access restriction on a range of bytes previously restricted with
    /// <see cref="IStream.LockRegion"/>.
    /// </summary>
    /// <param name="libOffset">
    /// The byte offset for the beginning of the range.
    /// </param>
    /// <param name="cb">
    /// The length, in bytes, of the range to be unrestricted.
    /// </param>
    /// <param name="dwLockType">
    /// The access restrictions previously placed on the range.
    /// </param>
    public void UnlockRegion(long libOffset, long cb, int dwLockType)
    {
      throw new System.NotSupportedException();
    }

    /// <summary>
    /// Writes a specified number of bytes into the stream object starting at the current seek
    /// pointer.
    /// </summary>
    /// <param name="buffer">
    /// The array of bytes to write to the stream.
    /// </param>
    /// <param name="length">
    /// The number of bytes to write into the stream. Setting <paramref name="length"/> to 0
    /// causes this method to perform a null write.
    /// </param>
    /// <param name="pCountWritten">
    /// Receives the actual number of bytes written to the stream.
    /// </param>
    [System.Security.SecurityCritical]
    public void Write(byte[] buffer, int length, System.IntPtr pCountWritten)
    {
      if (_stream == null)
        throw new System.InvalidOperationException();

      // Stream.Write writes the full length or throws, so length is reported back as the number of
      // bytes written.
      _stream.Write(buffer, 0, length);

      if (pCountWritten != System.IntPtr.Zero)
      {
        System.Runtime.InteropServices.Marshal.WriteInt32(pCountWritten, length);
      }
    }

    #region IDisposable Implementation

    /// <inheritdoc />
    public void Dispose()
    {
      Dispose(true);
      System.GC.SuppressFinalize(this);
    }

    private void Dispose(bool disposing)
    {
      // Repeated calls do nothing once the flag is set, and the flag is only set after the stream
      // has been released.
      if (_isDisposed != 0) return;

      if (disposing)
      {
        _stream?.Close();
        _stream?.Dispose();

        _stream = null;
      }

      System.Threading.Interlocked.Exchange(ref _isDisposed, 1);
    }

    /// <inheritdoc />
    public async ValueTask DisposeAsync() 
    {
      // The stream is released on a worker thread; Dispose(false) afterwards only sets the
      // disposed flag, because the stream is already null.
      await DisposeAsyncCore();
      Dispose(false);
      System.GC.SuppressFinalize(this);
    }

    private async ValueTask DisposeAsyncCore() 
    {
      await Task.Run(() => 
      {
        _stream?.Close();
        _stream?.Dispose();

        _stream = null;
      });
    }
    #endregion


    private Stream _stream;
    private int _isDisposed;
  }

}

using System.Diagnostics;
namespace braraVio.Preview
{
  /// <summary>
  /// Represent a preview document which can be a filename, a stream or a shell item.
  /// </summary>
  [DebuggerDisplay("{Name}", Name = "{Name}")]
  public sealed class PreviewDocument
  {
    /// <summary>
    /// Gets or sets the filename.
    /// </summary>
    /// <value>The name of the file.</value>
    public string Name { get; set; }

    /// <summary>
    /// Gets or sets the bytes describing the file.
    /// </summary>
    /// <value>The bytes.</value>
    public byte[] Bytes { get; set; }

    /// <summary>
    /// Empty instance of PreviewDocument
    /// </summary>
    public static PreviewDocument Empty = new PreviewDocument();
  }
}

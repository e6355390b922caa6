// Stand-in for Syncfusion.Pdf.Interactive.PdfAttachment (commercial library, not served): one
// embedded file. Its stream is read when the data is first needed (at Save), as the callers expect.
using System;
using System.IO;

namespace Syncfusion.Pdf.Interactive;

public class PdfAttachment
{
    private readonly Stream _stream;
    private byte[] _data;

    public PdfAttachment(string fileName, Stream stream)
    {
        FileName = fileName;
        _stream = stream ?? throw new ArgumentNullException(nameof(stream));
    }

    internal PdfAttachment(string fileName, byte[] data)
    {
        FileName = fileName;
        _data = data;
    }

    public string FileName { get; set; }

    public byte[] Data => _data ??= ReadAll(_stream);

    public string Description { get; set; }

    public string MimeType { get; set; }

    public DateTime CreationDate { get; set; }

    public DateTime ModificationDate { get; set; }

    public PdfAttachmentRelationship Relationship { get; set; } = PdfAttachmentRelationship.Unspecified;

    private static byte[] ReadAll(Stream stream)
    {
        using var buffer = new MemoryStream();
        stream.CopyTo(buffer);
        return buffer.ToArray();
    }
}

// Stand-in for Syncfusion.Pdf.Interactive.PdfAttachmentCollection (commercial library, not served).
using System.Collections;
using System.Collections.Generic;

namespace Syncfusion.Pdf.Interactive;

/// <summary>
/// This stub only adds, counts, indexes and enumerates attachments; Syncfusion's collection can
/// also insert and remove them.
/// </summary>
public class PdfAttachmentCollection : IEnumerable<PdfAttachment>
{
    private readonly List<PdfAttachment> _items = new();

    public int Count => _items.Count;

    public PdfAttachment this[int index] => _items[index];

    public int Add(PdfAttachment attachment)
    {
        _items.Add(attachment);
        return _items.Count - 1;
    }

    public IEnumerator<PdfAttachment> GetEnumerator() => _items.GetEnumerator();

    IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
}

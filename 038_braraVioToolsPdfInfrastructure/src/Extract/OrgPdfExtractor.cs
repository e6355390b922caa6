/*
 * Lazily reads the attachments of an in-memory PDF and yields one array per attachment: name,
 * bytes, extension, byte count, and creation and modification dates. Because the method is an
 * iterator, the null check and loading run only on first enumeration, and the document stays open
 * until enumeration ends.
 */
using braraVio.Tools.Pdf.Contracts.Infrastructure.Extract;
using Syncfusion.Pdf.Interactive;
using Syncfusion.Pdf.Parsing;
using braraVio.Tools.Pdf.Shared.Extensions;

namespace braraVio.Tools.Pdf.Infrastructure.Extract;

internal class OrgPdfExtractor : IOrgPdfExtractor
{
    IEnumerable<object[]> IOrgPdfExtractor.ExtractAttachments(byte[] pdfBytes)
    {
        ArgumentNullException.ThrowIfNull(pdfBytes);

        using var ms = new MemoryStream(pdfBytes, writable: false);
        using var document = new PdfLoadedDocument(ms);

        if (document?.Attachments is null || document.Attachments.Count == 0)
            yield break;

        foreach (PdfAttachment attachment in document.Attachments)
        {
            // A missing name becomes empty and missing data becomes an empty array, so size is
            // then 0.
            var fileName = attachment.FileName ?? string.Empty;
            var data = attachment.Data ?? Array.Empty<byte>();
            var extension = Path.GetExtension(fileName) ?? "";
            long size = data.Length;
            var creationDate = attachment.CreationDate.ToUtcOrMin();
            var modifiedDate = attachment.ModificationDate.ToUtcOrMin();
            
            yield return [
                fileName,
                data,
                extension,
                size,
                creationDate,
                modifiedDate
            ];
        }
    }
}

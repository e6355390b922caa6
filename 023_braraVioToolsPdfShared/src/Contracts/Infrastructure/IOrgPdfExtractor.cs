using System.Collections.Generic;

namespace braraVio.Tools.Pdf.Contracts.Infrastructure.Extract;

public interface IOrgPdfExtractor
{
    /// <summary>Rows of name, data, extension, size, creation and modification date.</summary>
    IEnumerable<object[]> ExtractAttachments(byte[] pdfBytes);
}

using System.Collections.Generic;

namespace braraVio.Tools.Pdf.Contracts.Library.Extract;

public interface IPdfExtractor
{
    /// <summary>Rows of name, bytes, extension, size, creation and modification date.</summary>
    IEnumerable<object[]> ExtractAttachments(byte[] pdfBytes);
}

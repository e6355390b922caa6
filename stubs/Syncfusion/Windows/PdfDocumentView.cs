// Stand-in for Syncfusion.Windows.Forms.PdfViewer.PdfDocumentView (commercial library, not served):
// a plain Windows Forms control that opens the document through PDFsharp and reports its page
// count; it draws no page.
using System.IO;
using System.Windows.Forms;
using PdfSharp.Pdf.IO;
using SharpDocument = PdfSharp.Pdf.PdfDocument;

namespace Syncfusion.Windows.Forms.PdfViewer;

public class PdfDocumentView : Control
{
    private SharpDocument _document;

    /// <summary>The number of pages of the loaded document; 0 when none is loaded.</summary>
    public int PageCount => _document?.PageCount ?? 0;

    public void Load(string filePath)
    {
        Unload();
        _document = PdfReader.Open(filePath, PdfDocumentOpenMode.Import);
    }

    public void Load(Stream stream)
    {
        Unload();
        if (stream.CanSeek) stream.Position = 0;
        _document = PdfReader.Open(stream, PdfDocumentOpenMode.Import);
    }

    public void Unload()
    {
        _document?.Dispose();
        _document = null;
    }
}

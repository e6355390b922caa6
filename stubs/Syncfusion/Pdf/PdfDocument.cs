// Stand-in for Syncfusion.Pdf.PdfDocument (commercial library, not served): a new PDF written by
// PDFsharp, with imported pages and embedded files. A ZUGFeRD level adds the /AF entry and the
// Factur-X XMP description of the invoice. PdfConformanceLevel is kept but no PDF/A conversion is
// done (fonts, colour profiles): PDFsharp cannot write PDF/A-3.
using System;
using System.IO;
using Syncfusion.Pdf.Interactive;
using Syncfusion.Pdf.Parsing;
using SharpDocument = PdfSharp.Pdf.PdfDocument;

namespace Syncfusion.Pdf;

public class PdfDocument : IDisposable
{
    private readonly SharpDocument _document = new();

    public PdfDocument() : this(PdfConformanceLevel.None)
    {
    }

    public PdfDocument(PdfConformanceLevel conformanceLevel) => ConformanceLevel = conformanceLevel;

    public PdfConformanceLevel ConformanceLevel { get; }

    public ZugferdConformanceLevel ZugferdConformanceLevel { get; set; }

    public bool EnableMemoryOptimization { get; set; }

    public PdfAttachmentCollection Attachments { get; } = new();

    public void ImportPage(PdfLoadedDocument loadedDocument, int pageIndex)
        => _document.AddPage(loadedDocument.Document.Pages[pageIndex]);

    public void Save(string fileName)
    {
        if (_document.PageCount == 0)
            _document.AddPage();
        EmbeddedFiles.Write(_document, Attachments);

        using var output = new MemoryStream();
        _document.Save(output, false);
        var bytes = output.ToArray();
        if (ZugferdConformanceLevel != ZugferdConformanceLevel.None)
            bytes = EmbeddedFiles.AddFacturXMetadata(bytes, Attachments, ZugferdConformanceLevel);
        File.WriteAllBytes(fileName, bytes);
    }

    public void Dispose() => _document.Dispose();
}

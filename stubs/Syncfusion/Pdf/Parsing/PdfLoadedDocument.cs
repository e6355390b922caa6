// Stand-in for Syncfusion.Pdf.Parsing.PdfLoadedDocument (commercial library, not served): an
// existing PDF opened by PDFsharp; its pages can be imported and its embedded files listed.
using System;
using System.IO;
using Syncfusion.Pdf.Interactive;
using PdfSharp.Pdf.IO;
using SharpDocument = PdfSharp.Pdf.PdfDocument;

namespace Syncfusion.Pdf.Parsing;

public class PdfLoadedDocument : IDisposable
{
    private PdfAttachmentCollection _attachments;

    public PdfLoadedDocument(string file) => Document = PdfReader.Open(file, PdfDocumentOpenMode.Import);

    public PdfLoadedDocument(Stream file) => Document = PdfReader.Open(file, PdfDocumentOpenMode.Import);

    internal SharpDocument Document { get; }

    public bool EnableMemoryOptimization { get; set; }

    public PdfLoadedPageCollection Pages => new(Document.PageCount);

    /// <summary>The files of the document's EmbeddedFiles name tree.</summary>
    public PdfAttachmentCollection Attachments => _attachments ??= EmbeddedFiles.Read(Document);

    public void Dispose() => Document.Dispose();
}

public class PdfLoadedPageCollection
{
    internal PdfLoadedPageCollection(int count) => Count = count;

    public int Count { get; }
}

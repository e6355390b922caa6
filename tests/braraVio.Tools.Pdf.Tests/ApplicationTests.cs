/*
 * Tests the PDF COM class Application: attaching files to a PDF and reading them back, the
 * handling of an e-invoice XML, and error reporting. Each test instance works in its own temp
 * folder, which Dispose removes. MakePdf writes a one-page PDF with PDFsharp, and Write places a
 * named file beside it. ExtractAttachment returns rows as object arrays; these tests read index 0
 * as the name, 1 as the bytes, 2 as the extension, 3 as the size as a long and 5 as a date.
 * Failures reach the caller as COMException.
 */
using System;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using PdfSharp.Pdf;
using PdfSharp.Pdf.Advanced;
using PdfSharp.Pdf.IO;
using Xunit;

namespace braraVio.Tools.Pdf.Tests;

/// <summary>The COM class as its host creates it (parameterless, services from the IoC container).</summary>
public class ApplicationTests : IDisposable
{
    private readonly string _dir = Path.Combine(Path.GetTempPath(), "pdftests-" + Guid.NewGuid().ToString("N"));

    public ApplicationTests() => Directory.CreateDirectory(_dir);

    public void Dispose() => Directory.Delete(_dir, true);

    /// <summary>
    /// The method is internal static so LibraryTests can reuse it. It returns the path it was
    /// given, so it can be written inline.
    /// </summary>
    internal static string MakePdf(string path)
    {
        using var document = new PdfSharp.Pdf.PdfDocument();
        document.AddPage();
        document.Save(path);
        return path;
    }

    private string Write(string name, byte[] data)
    {
        var path = Path.Combine(_dir, name);
        File.WriteAllBytes(path, data);
        return path;
    }

    /// <summary>
    /// The test runs twice: once writing to a separate out.pdf, and once overwriting the input in
    /// place.
    /// </summary>
    [Theory]
    [InlineData(false)]
    [InlineData(true)]
    public void AddAttachments_then_ExtractAttachment_gives_the_files_back(bool samePath)
    {
        var input = MakePdf(Path.Combine(_dir, "in.pdf"));
        var output = samePath ? input : Path.Combine(_dir, "out.pdf");
        var text = Encoding.UTF8.GetBytes("Hallo Welt");
        // Each i*7 is cut to a byte, so the values wrap modulo 256. For example, i=36 gives 252
        // and i=37 gives 259, stored as 3.
        var binary = Enumerable.Range(0, 3000).Select(i => (byte)(i * 7)).ToArray();
        var files = new object[] { Write("note.txt", text), Write("data.bin", binary) };

        using var app = new Application();
        app.AddAttachments(input, files, output);

        // Sorting by name fixes the row order, putting data.bin first, so rows[0] is the binary
        // file and rows[1] the text.
        var rows = app.ExtractAttachment(output).Cast<object[]>().OrderBy(r => (string)r[0]).ToList();
        Assert.Equal(new[] { "data.bin", "note.txt" }, rows.Select(r => (string)r[0]));
        Assert.Equal(binary, (byte[])rows[0][1]);
        Assert.Equal(text, (byte[])rows[1][1]);
        Assert.Equal(new object[] { ".bin", ".txt" }, rows.Select(r => r[2]));
        // The sizes come back as long: 3000 for the binary file and 10 for "Hallo Welt", which is
        // 10 bytes in UTF-8.
        Assert.Equal(new object[] { 3000L, (long)text.Length }, rows.Select(r => r[3]));
        Assert.All(rows, r => Assert.NotEqual(DateTime.MinValue, (DateTime)r[5]));
        // In place, the folder still holds a single PDF. Otherwise the untouched input must still
        // report no attachments.
        if (samePath)
            Assert.Single(Directory.GetFiles(_dir, "*.pdf"));
        else
            Assert.Empty(app.ExtractAttachment(input));
    }

    [Fact]
    public void An_einvoice_is_attached_under_the_configured_name_with_the_zugferd_settings()
    {
        var input = MakePdf(Path.Combine(_dir, "in.pdf"));
        var output = Path.Combine(_dir, "out.pdf");
        // Only this document has the CrossIndustryInvoice root in that namespace. settings.xml is
        // plain XML, and the asserts show it is not handled as an invoice.
        var invoice = Encoding.UTF8.GetBytes(
            "<rsm:CrossIndustryInvoice xmlns:rsm=\"urn:un:unece:uncefact:data:standard:CrossIndustryInvoice:100\">" +
            "<rsm:ExchangedDocument/></rsm:CrossIndustryInvoice>");
        var plainXml = Encoding.UTF8.GetBytes("<settings><a>1</a></settings>");
        var files = new object[] { Write("RE-4711.xml", invoice), Write("settings.xml", plainXml) };

        using var app = new Application();
        app.AddAttachments(input, files, output);

        // This overload takes the PDF's bytes rather than a path.
        var rows = app.ExtractAttachment(File.ReadAllBytes(output)).Cast<object[]>().ToDictionary(r => (string)r[0]);
        // The invoice is stored as factur-x.xml instead of RE-4711.xml, while settings.xml keeps
        // its own name.
        Assert.Equal(new[] { "factur-x.xml", "settings.xml" }, rows.Keys.OrderBy(k => k));
        Assert.Equal(invoice, (byte[])rows["factur-x.xml"][1]);

        using var pdf = PdfReader.Open(output, PdfDocumentOpenMode.Import);
        var catalog = pdf.Internals.Catalog;
        // The lookup goes from the catalog's /Names to /EmbeddedFiles to its /Names array, which
        // alternates names and references to file specifications.
        var pairs = ((PdfDictionary)((PdfReference)((PdfDictionary)((PdfReference)catalog.Elements["/Names"]).Value)
            .Elements["/EmbeddedFiles"]).Value).Elements.GetArray("/Names");
        // The array has two entries per file. The odd indices hold the spec references, and the
        // specs are keyed by their /UF file name.
        var specs = Enumerable.Range(0, pairs.Elements.Count / 2)
            .Select(i => (PdfDictionary)((PdfReference)pairs.Elements[2 * i + 1]).Value)
            .ToDictionary(s => s.Elements.GetString("/UF"));
        var spec = specs["factur-x.xml"];
        Assert.Equal("/Alternative", spec.Elements.GetName("/AFRelationship"));
        Assert.Equal("Factur-X", spec.Elements.GetString("/Desc"));
        // /EF /F leads to the embedded file stream, whose /Subtype gives the MIME type as a PDF
        // name.
        var stream = (PdfDictionary)((PdfReference)spec.Elements.GetDictionary("/EF").Elements["/F"]).Value;
        Assert.Equal("/application/xml", stream.Elements.GetName("/Subtype"));
        // The catalog's /AF array holds exactly one reference, and it is the invoice's own spec
        // object, not a copy.
        Assert.Same(spec, ((PdfReference)catalog.Elements.GetArray("/AF").Elements.Single()).Value);
        // The plain XML file gets no /AFRelationship name, and its description is built from the
        // file name without its extension.
        Assert.Equal("", specs["settings.xml"].Elements.GetName("/AFRelationship"));
        Assert.Equal("Attachment: settings", specs["settings.xml"].Elements.GetString("/Desc"));
        // The XMP metadata stream is read unfiltered and carries the invoice's file name and
        // conformance level.
        var xmp = Encoding.UTF8.GetString(((PdfDictionary)((PdfReference)catalog.Elements["/Metadata"]).Value).Stream.UnfilteredValue);
        Assert.Contains("<fx:DocumentFileName>factur-x.xml</fx:DocumentFileName>", xmp);
        Assert.Contains("<fx:ConformanceLevel>BASIC</fx:ConformanceLevel>", xmp);
    }

    [Fact]
    public void Error_paths_missing_file_empty_argument_and_a_pdf_without_attachments()
    {
        var input = MakePdf(Path.Combine(_dir, "in.pdf"));
        var note = Write("note.txt", Encoding.UTF8.GetBytes("x"));
        var output = Path.Combine(_dir, "out.pdf");
        using var app = new Application();

        // A missing input and a missing attachment both fail, and neither failure leaves an output
        // file behind.
        Assert.Throws<COMException>(() => app.AddAttachment(Path.Combine(_dir, "missing.pdf"), note, output));
        Assert.Throws<COMException>(() => app.AddAttachment(input, Path.Combine(_dir, "missing.txt"), output));
        Assert.False(File.Exists(output));

        // An empty attachment path is refused with a message saying the argument is null or empty.
        var empty = Assert.Throws<COMException>(() => app.AddAttachment(input, "", output));
        Assert.Contains("null or empty", empty.Message);
        Assert.Throws<COMException>(() => app.ExtractAttachment(""));

        // A PDF without attachments gives an empty result, not an error.
        Assert.Empty(app.ExtractAttachment(input));
    }
}

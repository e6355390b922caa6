/*
 * Tests the layer below the COM class: the inserter, the extractor and the argument validator.
 * Each is resolved from a container filled by three installers, using the interface's name as the
 * key. Each test instance has its own temp folder, created by the constructor and deleted by
 * Dispose. One test embeds a file and finds it again by extraction. Another builds a PDF by hand
 * whose only attachment sits in a page annotation. The last checks which parameter name the
 * validator reports for an empty or null argument.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using braraVio.DependencyInversion.Container;
using braraVio.Tools.Pdf.Contracts.Library.Embed;
using braraVio.Tools.Pdf.Contracts.Library.Extract;
using braraVio.Tools.Pdf.Contracts.Library.Verifiers;
using braraVio.Tools.Pdf.Library.Installers;
using PdfSharp.Pdf;
using Xunit;

namespace braraVio.Tools.Pdf.Tests;

/// <summary>The PDFsharp library (002), joined through its installers as a host does.</summary>
public class LibraryTests : IDisposable
{
    private readonly string _dir = Path.Combine(Path.GetTempPath(), "pdftests-" + Guid.NewGuid().ToString("N"));
    /// <summary>
    /// The container is built once per test instance, after all three installers have been applied.
    /// </summary>
    private readonly IBraraVioContainer _container = new BraraVioContainer()
        .Install(new ArgumentValidatorInstaller(), new EmbedInstaller(), new ExtractInstaller());

    public LibraryTests() => Directory.CreateDirectory(_dir);

    public void Dispose() => Directory.Delete(_dir, true);

    /// <summary>
    /// The property resolves the extractor again on every access.
    /// </summary>
    private IPdfExtractor Extractor => (IPdfExtractor)_container.Resolve(nameof(IPdfExtractor));

    [Fact]
    public async Task The_inserter_adds_a_file_that_the_extractor_finds_in_the_name_tree()
    {
        var input = ApplicationTests.MakePdf(Path.Combine(_dir, "in.pdf"));
        var output = Path.Combine(_dir, "out.pdf");
        var data = Encoding.UTF8.GetBytes("Rechnung 4711");
        var attachment = Path.Combine(_dir, "rechnung.txt");
        File.WriteAllBytes(attachment, data);

        // The inserter reads the input and writes the result to the separate output path, which is
        // awaited before extraction.
        await ((IPdfInserter)_container.Resolve(nameof(IPdfInserter))).EmbedAttachment(input, attachment, output);

        // Here index 4 is the date, with 0 as the name, 1 as the bytes, 2 as the extension and 3
        // as the size as a long.
        var row = Assert.Single(Extractor.ExtractAttachments(File.ReadAllBytes(output)));
        Assert.Equal("rechnung.txt", row[0]);
        Assert.Equal(data, (byte[])row[1]);
        Assert.Equal(".txt", row[2]);
        Assert.Equal((long)data.Length, row[3]);
        Assert.Equal(DateTime.UtcNow.Year, ((DateTime)row[4]).Year);
        // The input file gained nothing, so it still reports no attachments.
        Assert.Empty(Extractor.ExtractAttachments(File.ReadAllBytes(input)));
    }

    [Fact]
    public void The_extractor_finds_a_file_attachment_annotation()
    {
        // "note on page 1. " has 16 characters, so 40 repeats give 640 bytes.
        var data = Encoding.UTF8.GetBytes(string.Concat(Enumerable.Repeat("note on page 1. ", 40)));
        byte[] pdf;
        using (var document = new PdfDocument())
        {
            var page = document.AddPage();
            var file = new PdfDictionary(document);
            file.Elements["/Type"] = new PdfName("/EmbeddedFile");
            file.CreateStream(data);
            // The stream is Flate-compressed, so the extractor has to decode filtered data to get
            // the bytes back.
            file.Stream.Zip();
            // The stream is registered as an indirect object so it gets the Reference used by /EF
            // /F.
            document.Internals.AddObject(file);
            var ef = new PdfDictionary(document);
            ef.Elements["/F"] = file.Reference;
            var spec = new PdfDictionary(document);
            spec.Elements["/Type"] = new PdfName("/Filespec");
            spec.Elements["/F"] = new PdfString("note.txt");
            // ef and spec stay direct objects nested inside the annotation.
            spec.Elements["/EF"] = ef;
            var annotation = new PdfDictionary(document);
            annotation.Elements["/Type"] = new PdfName("/Annot");
            annotation.Elements["/Subtype"] = new PdfName("/FileAttachment");
            annotation.Elements["/Rect"] = new PdfArray(document, new PdfInteger(10), new PdfInteger(10), new PdfInteger(30), new PdfInteger(30));
            annotation.Elements["/FS"] = spec;
            document.Internals.AddObject(annotation);
            // The file is reachable only through the page's /Annots, with no /EmbeddedFiles name
            // tree, so finding it depends on the extractor walking annotations.
            page.Elements["/Annots"] = new PdfArray(document, annotation.Reference);
            using var buffer = new MemoryStream();
            // false leaves the MemoryStream open so ToArray can still read it after saving.
            document.Save(buffer, false);
            pdf = buffer.ToArray();
        }

        var row = Assert.Single(Extractor.ExtractAttachments(pdf));
        Assert.Equal("note.txt", row[0]);
        Assert.Equal(data, (byte[])row[1]);
    }

    [Fact]
    public void The_validator_names_the_empty_argument()
    {
        var validator = (IArgumentValidator)_container.Resolve(nameof(IArgumentValidator));

        // Each argument is a pair of value and parameter name. The call returns true when every
        // value is non-empty.
        Assert.True(validator.ValidateArguments(["a.pdf", "source"], ["b.pdf", "target"]));
        // An empty value raises ArgumentNullException, whose ParamName is the second element of
        // the failing pair.
        Assert.Equal("target", Assert.Throws<ArgumentNullException>(() => validator.ValidateArguments(["a.pdf", "source"], ["", "target"])).ParamName);
        // A null value is reported the same way, here with a single pair.
        Assert.Equal("source", Assert.Throws<ArgumentNullException>(() => validator.ValidateArguments([null, "source"])).ParamName);
    }
}

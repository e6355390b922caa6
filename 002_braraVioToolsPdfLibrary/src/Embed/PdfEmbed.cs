/*
 * Embeds a file into a PDF: the source is opened for modification, the file is attached under its
 * bare name, and the result is saved to the target path.
 */
namespace braraVio.Tools.Pdf.Library.Embed;

using Contracts.Library.Embed;

using PdfSharp.Pdf;
using PdfSharp.Pdf.IO;

using System.IO;
using System.Threading.Tasks;

internal class PdfEmbed : IPdfEmbed
{
    /// <summary>
    /// Runs on the thread pool so the synchronous PdfSharp open and save calls don't block the
    /// caller.
    /// </summary>
    public async Task TryPdfEmbed(string source, string attachment, string target) => await Task.Run(async () =>
    {
        PdfDocument document = PdfReader.Open(source, PdfDocumentOpenMode.Modify);

        string attachment_Name = Path.GetFileName(attachment);
        using MemoryStream attachment_Stream = new(await File.ReadAllBytesAsync(attachment));

        document.AddEmbeddedFile(attachment_Name, attachment_Stream);

        document.Save(target);
    });
}

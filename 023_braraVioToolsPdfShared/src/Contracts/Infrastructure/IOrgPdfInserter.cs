/*
 * Contract for embedding several attachment files, passed as params, into a PDF.
 */
namespace braraVio.Tools.Pdf.Contracts.Infrastructure.Embed;

public interface IOrgPdfInserter
{
    void EmbedAttachments(string source, string target, params string[] attachments);
}

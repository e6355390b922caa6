/*
 * Awaitable contract that embeds one attachment file into a PDF.
 */
using System.Threading.Tasks;

namespace braraVio.Tools.Pdf.Contracts.Library.Embed;

public interface IPdfEmbed
{
    Task TryPdfEmbed(string source, string attachment, string target);
}

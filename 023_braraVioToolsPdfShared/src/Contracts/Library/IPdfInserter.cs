/*
 * Awaitable contract that embeds a single attachment into a PDF document.
 */
using System.Threading.Tasks;

namespace braraVio.Tools.Pdf.Contracts.Library.Embed;

public interface IPdfInserter
{
    Task EmbedAttachment(string source, string attachment, string target);
}

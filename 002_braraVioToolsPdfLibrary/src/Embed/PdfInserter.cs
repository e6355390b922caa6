/*
 * Embeds one file into a copy of a PDF. The source is opened, the attachment's bytes are added as
 * an embedded file named after the attachment's file name, and the result is saved to the target
 * path.
 */
namespace braraVio.Tools.Pdf.Library.Embed
{
    using Contracts.Library.Embed;

    using PdfSharp.Pdf;
    using PdfSharp.Pdf.IO;

    using System.IO;
    using System.Threading.Tasks;

    #region Using Directives

    #endregion

    internal class PdfInserter : IPdfInserter
    {
        #region Public Methods and Operators

        public async Task EmbedAttachment(string source,
                                           string attachment,
                                           string target)
        {
            // The work runs inside Task.Run, so the synchronous PdfReader.Open call happens on a
            // pool thread.
            await Task.Run(async () =>
                           {
                               var document = PdfReader.Open(source);
                               var fileName = Path.GetFileName(attachment);

                               var fileBytes = await File.ReadAllBytesAsync(attachment);
                               var attachmentStream = new MemoryStream(fileBytes);

                               try
                               {
                                   document.AddEmbeddedFile(fileName, attachmentStream);
                                   await document.SaveAsync(target);
                               }
                               finally
                               {
                                   // Disposed only after the save has been awaited, and also when
                                   // embedding or saving throws.
                                   await attachmentStream.DisposeAsync();
                               }
                           });
        }

        #endregion
    }
}

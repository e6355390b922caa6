/*
 * Exposes PDF attachment embedding and extraction to COM clients as a registered class with a
 * fixed ProgId. The constructor pulls a validator, inserter, extractor and logger from the
 * process-wide IoC container. Each public method logs, validates its arguments and hands off to
 * the inserter or extractor, and any exception is logged and rethrown as a COMException. Embedding
 * goes through ValidateArguments and then EmbedAttachments, which writes to a temporary file when
 * input and output resolve to the same path. Disposing or finalizing any instance resets the
 * shared container, so the next constructed instance rebuilds it.
 */
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Logging;
using braraVio.Logging.Shared.Extensions;
using braraVio.Tools.Pdf.Contracts.COM;
using braraVio.Tools.Pdf.Contracts.Infrastructure.Embed;
using braraVio.Tools.Pdf.Contracts.Infrastructure.Extract;
using braraVio.Tools.Pdf.Contracts.Services.Verifiers;
using braraVio.Tools.Pdf.Managers;
using braraVio.Tools.Pdf.Shared.Extensions;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace braraVio.Tools.Pdf
{
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    [Guid("C5168B07-EF72-49A0-A303-BEDD09D70BFA")]
    [ProgId("braraVio.Tools.Pdf")]
    public class Application : IApplication, IDisposable
    {
        private readonly IArgumentValidator _validator;
        private readonly IOrgPdfInserter _pdfInserter;
        private readonly IOrgPdfExtractor _pdfExtractor;
        private readonly ILogger<Application> _logger;

        /// <summary>
        /// Resolves the dependencies from IoC.Provider, which builds the shared container on first
        /// use. Any failure while building it or resolving a service is rethrown as a COMException
        /// that keeps only the original message.
        /// </summary>
        public Application()
        {
            try
            {
                var provider = IoC.Provider;

                _validator = provider.GetRequiredService<IArgumentValidator>() 
                    ?? throw new ArgumentNullException(nameof(IArgumentValidator));
                _pdfInserter = provider.GetRequiredService<IOrgPdfInserter>() 
                    ?? throw new ArgumentNullException(nameof(IOrgPdfInserter));
                _pdfExtractor = provider.GetRequiredService<IOrgPdfExtractor>() 
                    ?? throw new ArgumentNullException(nameof(IOrgPdfExtractor));
                _logger = provider.GetRequiredService<ILogger<Application>>()
                    ?? throw new ArgumentNullException(nameof(ILogger));

            }
            catch (Exception ex)
            {
                throw new COMException(ex.Message);
            }
        }
        /// <summary>
        /// Runs Dispose when an instance is collected without being disposed, which also resets the
        /// container shared with every other instance.
        /// </summary>
        ~Application()
        {
            this.Dispose();
        }

        #region IApplication Methods

        /// <summary>
        /// Attaches a single file as an attachment to a PDF document.
        /// </summary>
        /// <param name="inputPdf">The path to the input PDF document.</param>
        /// <param name="attachmentFilePath">The path to the attachment file.</param>
        /// <param name="outputPdf">The path to the output PDF document with the attachment.</param>
        public void AddAttachment(string inputPdf, string attachmentFilePath, string outputPdf)
        {
            try
            {
                ValidateArguments(inputPdf, outputPdf, "AddAttachment", attachmentFilePath);
                // Validation runs first, so a bad argument throws before any file is touched. The
                // explicit name string fills the method parameter, so log entries carry the public
                // method name.
                EmbedAttachments(inputPdf, outputPdf, "AddAttachment", attachmentFilePath);
            }
            catch (Exception ex)
            {
                _logger.LogException(ex.Message, ex, "AddAttachment");
                throw new COMException(ex.Message);
            }
        }

        /// <summary>
        /// Adds multiple attachments to a PDF document.
        /// </summary>
        /// <param name="inputPdf">The path to the input PDF document.</param>
        /// <param name="attachments">The paths to the attachment files.</param>
        /// <param name="outputPdf">The path to the output PDF document with the attachments.</param>
        public void AddAttachments(string inputPdf, object attachments, string outputPdf)
        {
            try
            {
                // The attachments argument arrives from COM as either a single string or an object
                // array. For example, an array holding "a.txt", null, 5 and "" yields just
                // ["a.txt"]. If nothing survives, indexing attachments[0] in ValidateArguments
                // throws, and the catch reports that as a COMException.
                var paths = GetPaths(attachments);

                ValidateArguments(inputPdf, outputPdf, "AddAttachments", paths.ToArray());
                EmbedAttachments(inputPdf, outputPdf, "AddAttachments", paths.ToArray());
            }
            catch (Exception ex)
            {
                _logger.LogException(ex.Message, ex, "AddAttachments");
                throw new COMException(ex.Message);
            }
        }

        /// <summary>
        /// Extracts all file attachments from a PDF document.
        /// </summary>
        /// <param name="inputPdf">The path to the PDF document, or its content as a byte array.</param>
        /// <returns>
        /// An array whose elements are the attachment entries returned by the extractor.
        /// </returns>
        public object[] ExtractAttachment(object inputPdf)
        {
            try
            {
                _logger.LogInfo($"Validating arguments: {inputPdf}", "ExtractAttachment");
                _validator.ValidateArguments(new object[][] { [inputPdf, nameof(inputPdf)] });

                _logger.LogInfo($"Trying to extract attachments from PDF file at path: {inputPdf}", "ExtractAttachment");

                // A byte array is used as it is. Otherwise the argument must be a string path, and
                // the whole file is read into memory; any other type is rejected.
                if (inputPdf is not byte[] pdfBuffer)
                {
                    if (inputPdf is not string pdfPath)
                    {
                        throw new ArgumentException($"Unexpected type of the argument.", nameof(inputPdf));
                    }

                    pdfBuffer = File.ReadAllBytes(pdfPath);
                }
                var list = _pdfExtractor
                    .ExtractAttachments(pdfBuffer)
                    .ToList();

                // Copying into a List<object> returns a plain object[] whatever the extractor's
                // element type is, and COM marshals an object[] as a variant array.
                var com = new List<object>();
                com.AddRange(list.Cast<object>());
                
                return com.ToArray();
            }
            catch (Exception ex)
            {
                _logger.LogException(ex.Message, ex, "ExtractAttachment");
                throw new COMException(ex.Message);
            }
        }
        #endregion

        #region Helper Methods
        /// <summary>
        /// Any other argument type, including null, produces an empty list rather than an error.
        /// </summary>
        private static List<string> GetPaths(object attachments)
        {
            var paths = new List<string>();
            switch (attachments)
            {
                case string path:
                    if (!string.IsNullOrEmpty(path))
                        paths.Add(path);
                    break;

                case object[] objArray:
                    paths.AddRange(objArray
                        .OfType<string>()
                        .Where(s => !string.IsNullOrEmpty(s)));
                    break;
            }

            return paths;
        }

        /// <summary>
        /// Only the first attachment goes to the validator, alongside the input and output paths.
        /// Both callers pass the method name explicitly, so the CallerMemberName default is never
        /// used.
        /// </summary>
        private void ValidateArguments(string inputPdf, string outputPdf, [CallerMemberName] string method = "", params string[] attachments)
        {
            _logger.LogInfo($"Validating arguments:\nInput: {inputPdf},\nAttachments: [.. {string.Join("; ", attachments)}],\nOutput: {outputPdf}", method);
            _validator.ValidateArguments(new object[][]
            {
                [inputPdf, nameof(inputPdf)],
                [attachments[0], nameof(attachments)],
                [outputPdf, nameof(outputPdf)]
            });
        }

        private void EmbedAttachments(string inputPdf, string outputPdf, [CallerMemberName] string method = "", params string[] attachments) 
        {
            // Both paths are made absolute so that relative and absolute spellings of one file
            // compare equal. For example, with current directory C:\Work, "doc.pdf" and
            // "C:\work\DOC.PDF" match under the ordinal ignore-case comparison.
            var inputPath = Path.GetFullPath(inputPdf);
            var outputPath = Path.GetFullPath(outputPdf);

            // Use a temp file in the same folder as 'outputPdf'
            if (string.Equals(inputPath, outputPath, StringComparison.OrdinalIgnoreCase))
            {
                var outputTmp = GetOutputPdfTmp(outputPath);

                _logger.LogInfo($"Trying to embed attachments into PDF.\nInput: {inputPath},\nTempOutput: {outputTmp},\nAttachments: [.. {string.Join("; ", attachments)}]", method);
                // Writing to a temp file keeps the inserter from writing over the file it is
                // reading. The original is deleted and the temp file moved into its place only
                // after the inserter returns.
                _pdfInserter.EmbedAttachments(inputPath, outputTmp, attachments);
                
                File.Delete(outputPath);
                _logger.LogInfo("Moving temp file " + outputTmp + " to " + outputPath, method);
                File.Move(outputTmp, outputPath);

                return;
            }

            _logger.LogInfo($"Trying to embed attachments into PDF.\nInput: {inputPath},\nOutput: {outputPath},\nAttachments: [.. {string.Join("; ", attachments)}]", method);
            _pdfInserter.EmbedAttachments(inputPath, outputPath, attachments);
        }

        /// <summary>
        /// Takes full path to the final output PDF (e.g. C:\out\attached.pdf).
        /// Returns something like: C:\out\attached_1234abcd5678efgh1234abcd5678efgh.tmp.pdf
        /// This guarantees uniqueness per parallel call.
        /// </summary>
        private static string GetOutputPdfTmp(string outputPdfPath)
        {
            var directory = Path.GetDirectoryName(outputPdfPath);
            // GetDirectoryName returns null for a root path such as C:\, which leaves no folder
            // for the temp file.
            if (directory == null)
            {
                throw new InvalidOperationException($"Directory name by this path: {outputPdfPath} not found!");
            }

            var filenameNoExt = Path.GetFileNameWithoutExtension(outputPdfPath);
            // The "N" format renders the Guid as 32 hex digits with no hyphens, as in the example
            // name above.
            var uniqueId = Guid.NewGuid();

            return directory.GetFilePath($"{filenameNoExt}_{uniqueId:N}.tmp.pdf", null);
        }

        /// <summary>
        /// Resets the process-wide container rather than anything owned only by this instance, and
        /// the next Application constructor rebuilds it. SuppressFinalize stops the finalizer from
        /// resetting it a second time.
        /// </summary>
        public void Dispose()
        {
            IoC.Reset();
            GC.SuppressFinalize(this);
        }
        #endregion

    }
}

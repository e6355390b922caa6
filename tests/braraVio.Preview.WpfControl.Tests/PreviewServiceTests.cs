/*
 * Drives PreviewService on a 400×300 Form whose fill-docked Panel serves as the IPreviewTarget.
 * NewService registers handler types under extension keys and under the __-prefixed pseudo-names.
 * Each test looks up a handler by file name, calls Preview with either a file path or a name plus
 * a stream, and inspects the one control the handler placed on the surface. Helpers write temp
 * files and build PNG bytes with System.Drawing and PDF bytes with PdfSharp.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Syncfusion.Windows.Forms.PdfViewer;
using braraVio.Tests.Shared;
using Xunit;

namespace braraVio.Preview.Tests
{
    /// <summary>
    /// 059's preview service shows documents with the handlers of 093, 119, 069 and 092 on a Windows
    /// Forms surface (Mono draws it on the X display).
    /// </summary>
    public class PreviewServiceTests : IClassFixture<Display>, IDisposable
    {
        /// <summary>
        /// The form's size sets the panel's client rectangle, which Target reports as StartBounds.
        /// </summary>
        private readonly Form _form = new Form { Width = 400, Height = 300 };
        private readonly Target _target = new Target();

        public PreviewServiceTests(Display display)
        {
            _form.Controls.Add(_target.Surface);
            _form.Show();
        }

        /// <summary>
        /// Disposing the form also disposes the panel and any handler control on it.
        /// </summary>
        public void Dispose() => _form.Dispose();

        private sealed class Target : IPreviewTarget
        {
            public readonly Panel Surface = new Panel { Dock = DockStyle.Fill };
            public IntPtr Handle => Surface.Handle;
            public Rectangle StartBounds => Surface.ClientRectangle;
            public event EventHandler<SizeChangedEventArgs> SizeChanged;
            /// <summary>
            /// Single throws unless the surface holds exactly one control, so a second Preview must
            /// replace the first handler rather than add to it.
            /// </summary>
            public Control Shown => Surface.Controls.Cast<Control>().Single();
        }

        /// <summary>The handlers as 059's PreviewControl.OnLoaded registers them (that WPF control does not run here).</summary>
        private PreviewService NewService(string handlerExtensionOverrides = "")
        {
            var service = new PreviewService(_target);
            // The __ keys are pseudo-names, not file extensions; a test reaches the error handler
            // by previewing the name "__ex".
            service.PreviewHandlers.Add("__noprev", new PreviewHandlerInfo { Type = typeof(EmptyPreviewHandler) });
            service.PreviewHandlers.Add("__ex", new PreviewHandlerInfo { Type = typeof(ErrorPreviewHandler) });
            service.PreviewHandlers.Add("__cstm", new PreviewHandlerInfo { Type = typeof(CustomTextPreviewHandler) });
            service.PreviewHandlers.Add("__busy", new PreviewHandlerInfo { Type = typeof(BusyPreviewHandler) });
            foreach (var extension in new[] { "__web", "xml" })
                service.PreviewHandlers.Add(extension, new PreviewHandlerInfo { Type = typeof(OnlinePreviewHandler) });
            // Any override string containing "pdf" adds the PDF handler; the default empty string
            // adds none.
            if (handlerExtensionOverrides.Contains("pdf"))
                service.PreviewHandlers.Add("pdf", new PreviewHandlerInfo { Type = typeof(PdfPreviewHandler) });
            foreach (var extension in new[] { "txt", "bat", "log", "cmd" })
                service.PreviewHandlers.Add(extension, new PreviewHandlerInfo { Type = typeof(TextPreviewHandler) });
            foreach (var extension in new[] { "tif", "tiff", "jpg", "jpeg", "png", "bmp", "gif" })
                service.PreviewHandlers.Add(extension, new PreviewHandlerInfo { Type = typeof(ImagePreviewHandler) });
            return service;
        }

        /// <summary>
        /// Depth-first search: it returns the control itself if it is a T, else the first match
        /// among its children in order, or null.
        /// </summary>
        private static T Find<T>(Control control) where T : Control =>
            control as T ?? control.Controls.Cast<Control>().Select(Find<T>).FirstOrDefault(c => c != null);

        private static string TempFile(string extension, byte[] content)
        {
            // The extension chosen here decides which handler Preview picks for the file.
            var path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + extension);
            File.WriteAllBytes(path, content);
            return path;
        }

        /// <summary>
        /// A blank bitmap is enough, because the image test checks only the size.
        /// </summary>
        private static byte[] Png(int width, int height)
        {
            using (var bitmap = new Bitmap(width, height))
            using (var stream = new MemoryStream())
            {
                bitmap.Save(stream, ImageFormat.Png);
                return stream.ToArray();
            }
        }

        private static byte[] Pdf(int pages)
        {
            using (var document = new PdfSharp.Pdf.PdfDocument())
            using (var stream = new MemoryStream())
            {
                for (var i = 0; i < pages; i++)
                    document.AddPage();
                document.Save(stream);
                return stream.ToArray();
            }
        }

        [Fact]
        public void PicksTheHandlerForEachKind_AndPdfOnlyByOverride()
        {
            var service = NewService();
            PreviewHandlerInfo info;

            // "notes.TXT" matches the "txt" key, so the lookup ignores the case of the extension.
            Assert.True(service.TryFindInfo("notes.TXT", out info));
            Assert.Equal(typeof(TextPreviewHandler), info.Type);
            Assert.Equal(PreviewKind.File, service.GetSupportedPreviewKind("notes.TXT"));
            Assert.True(service.TryFindInfo("scan.png", out info));
            Assert.Equal(typeof(ImagePreviewHandler), info.Type);
            // The image handler reports PreviewKind.Unknown where the text handler reports File;
            // the broken-document theory uses this to choose between a path and a stream.
            Assert.Equal(PreviewKind.Unknown, service.GetSupportedPreviewKind("scan.png"));
            Assert.True(service.TryFindInfo("invoice.xml", out info));
            Assert.Equal(typeof(OnlinePreviewHandler), info.Type);
            Assert.False(service.CanPreview("archive.zip"));
            // A name with no extension finds no handler either.
            Assert.False(service.CanPreview("README"));
            // Without the override no handler of the program takes PDFs, and here the shell has none.
            Assert.False(service.CanPreview("report.pdf"));

            var overridden = NewService("pdf");
            Assert.True(overridden.TryFindInfo("report.pdf", out info));
            Assert.Equal(typeof(PdfPreviewHandler), info.Type);
            Assert.Equal(PreviewKind.File, overridden.GetSupportedPreviewKind("report.pdf"));
        }

        [Fact]
        public void PreviewsATextFile_TheTextBoxHoldsItsText()
        {
            var path = TempFile(".txt", Encoding.UTF8.GetBytes("Dear customer,\r\nyour order has shipped."));

            // The path overload hands the handler the file itself.
            NewService().Preview(path);

            Assert.IsType<TextPreviewHandler>(_target.Shown);
            Assert.Equal("Dear customer,\r\nyour order has shipped.", Find<TextBox>(_target.Shown).Text);
        }

        [Fact]
        public void PreviewsAnImageStream_ThePictureHasItsSize()
        {
            // The stream overload takes a name only to choose the handler by its extension.
            NewService().Preview("scan.png", new MemoryStream(Png(40, 30)));

            Assert.IsType<ImagePreviewHandler>(_target.Shown);
            Assert.Equal(new Size(40, 30), Find<ScalingPictureBox>(_target.Shown).Image.Size);
        }

        [Fact]
        public void PreviewsAPdfFile_TheViewerHasItsPages()
        {
            var path = TempFile(".pdf", Pdf(2));

            NewService("pdf").Preview(path);

            Assert.IsType<PdfPreviewHandler>(_target.Shown);
            Assert.Equal(2, Find<PdfDocumentView>(_target.Shown).PageCount);
        }

        [Fact]
        public void AnUnknownExtension_FallsToTheEmptyHandler_AndReplacesThePreviousOne()
        {
            var service = NewService();
            service.Preview("scan.png", new MemoryStream(Png(4, 4)));

            // .zip has no registered key, so Preview falls back to the EmptyPreviewHandler
            // registered as __noprev.
            service.Preview("archive.zip", new MemoryStream(new byte[] { 80, 75, 3, 4 }));

            Assert.IsType<EmptyPreviewHandler>(_target.Shown);
        }

        /// <summary>
        /// Two cases: a zero-byte .png, and plain text named .pdf.
        /// </summary>
        public static IEnumerable<object[]> BrokenDocuments => new[]
        {
            new object[] { "empty.png", new byte[0] },
            new object[] { "letter.pdf", Encoding.ASCII.GetBytes("not a PDF, only text") },
        };

        /// <summary>
        /// A handler that cannot read the document throws; 059's control then shows the exception
        /// with the error handler (DisplayError).
        /// </summary>
        [Theory, MemberData(nameof(BrokenDocuments))]
        public void ADocumentThatIsNotWhatItsExtensionSays_Fails_AndTheErrorHandlerShowsWhy(string name, byte[] content)
        {
            // The override is needed so letter.pdf reaches PdfPreviewHandler instead of finding no
            // handler.
            var service = NewService("pdf");

            var error = Record.Exception(() =>
            {
                // Trace: letter.pdf is of kind File, so it goes through a temp file; empty.png is
                // Unknown, so it goes as a stream.
                if (service.GetSupportedPreviewKind(name) == PreviewKind.File)
                    service.Preview(TempFile(Path.GetExtension(name), content));
                else
                    service.Preview(name, new MemoryStream(content));
            });
            Assert.NotNull(error);

            // The exception's text is sent as a UTF-8 stream under "__ex", and the error handler
            // must show exactly that text in its TextBox.
            service.Preview("__ex", new MemoryStream(Encoding.UTF8.GetBytes(error.ToString())));
            Assert.IsType<ErrorPreviewHandler>(_target.Shown);
            Assert.Equal(error.ToString(), Find<TextBox>(_target.Shown).Text);
        }
    }
}

// Stand-in for the preview's host window: 035's MainWindow hosts 059's WPF PreviewControl, which
// Mono cannot run. This Windows Forms window's panel is the preview target instead; the handlers
// are registered as PreviewControl.OnLoaded registers them (pdf, eml and msg only when 059's setting
// HandlerExtensionOverrides lists them), each file given is previewed through 059's PreviewService
// as PreviewControl.Preview hands over a file, and what the handler shows is printed.
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using braraVio.Preview;
using Syncfusion.Windows.Forms.PdfViewer;

namespace PreviewHost
{
    /// <summary>
    /// Runs the given files through the preview service one after another on a shown form, and
    /// returns 1 when no file is given. After each preview it pumps the message queue and expects
    /// exactly one control on the panel, since Single throws otherwise. It then prints the file,
    /// its route (no handler, as file or as stream) and a summary. The summary comes, in this order
    /// of preference, from the first PDF view, loaded picture, text box or web browser found
    /// anywhere beneath that control.
    /// </summary>
    public static class Program
    {
        private sealed class Target : IPreviewTarget
        {
            public readonly Panel Surface = new Panel { Dock = DockStyle.Fill };
            public IntPtr Handle => Surface.Handle;
            public Rectangle StartBounds => Surface.ClientRectangle;
            public event EventHandler<braraVio.Preview.SizeChangedEventArgs> SizeChanged;
        }

        [STAThread]
        public static int Main(string[] files)
        {
            if (files.Length == 0)
            {
                Console.Error.WriteLine("Usage: PreviewHost <file> [<file>]...");
                return 1;
            }

            var target = new Target();
            using (var form = new Form { Text = "Dokumentvorschau", Width = 600, Height = 400 })
            {
                form.Controls.Add(target.Surface);
                form.Show();
                var service = new PreviewService(target);
                Register(service);
                foreach (var file in files)
                {
                    var path = Path.GetFullPath(file);
                    var kind = !service.CanPreview(path) ? "no handler" : service.GetSupportedPreviewKind(path) == PreviewKind.File ? "as file" : "as stream";
                    Preview(service, path);
                    Application.DoEvents();
                    var shown = target.Surface.Controls.Cast<Control>().Single();
                    Console.WriteLine("{0} ({1}): {2} {3}", Path.GetFileName(file), kind, shown.GetType().Name, Describe(shown));
                }
            }
            return 0;
        }

        private static void Register(PreviewService service)
        {
            var overrides = braraVio.Preview.Properties.Settings.Default.HandlerExtensionOverrides;
            service.PreviewHandlers.Add("__noprev", new PreviewHandlerInfo { Name = "Empty Preview Handler", Type = typeof(EmptyPreviewHandler) });
            service.PreviewHandlers.Add("__ex", new PreviewHandlerInfo { Name = "braraVio Error Preview Handler", Type = typeof(ErrorPreviewHandler) });
            service.PreviewHandlers.Add("__cstm", new PreviewHandlerInfo { Name = "braraVio Custom Text Preview Handler", Type = typeof(CustomTextPreviewHandler) });
            service.PreviewHandlers.Add("__busy", new PreviewHandlerInfo { Name = "braraVio Busy Preview Handler", Type = typeof(BusyPreviewHandler) });
            Associate(service, typeof(OnlinePreviewHandler), "__web", "xml");
            if (overrides.Contains("pdf")) Associate(service, typeof(PdfPreviewHandler), "pdf");
            if (overrides.Contains("eml")) Associate(service, typeof(EmlPreviewHandler), "eml");
            if (overrides.Contains("msg")) Associate(service, typeof(OutlookPreviewHandler), "msg");
            Associate(service, typeof(TextPreviewHandler), "txt", "bat", "log", "cmd");
            Associate(service, typeof(ImagePreviewHandler), "tif", "tiff", "jpg", "jpeg", "png", "bmp", "gif");
        }

        private static void Associate(PreviewService service, Type handler, params string[] extensions)
        {
            foreach (var extension in extensions)
                service.PreviewHandlers.Add(extension, new PreviewHandlerInfo { Name = handler.Name, Type = handler });
        }

        // A file without a handler gets the empty one; a handler's failure is shown by the error handler.
        private static void Preview(PreviewService service, string path)
        {
            try
            {
                if (!service.CanPreview(path))
                    service.Preview("__noprev", new MemoryStream());
                else if (service.GetSupportedPreviewKind(path) == PreviewKind.File)
                    service.Preview(path);
                else if (string.Equals(Path.GetExtension(path), ".xml", StringComparison.OrdinalIgnoreCase))
                    service.Preview(Path.GetFileName(path), new MemoryStream(Encoding.UTF8.GetBytes(new Uri(path).AbsoluteUri), false));
                else
                    service.Preview(Path.GetFileName(path), new MemoryStream(File.ReadAllBytes(path)));
            }
            catch (Exception ex)
            {
                service.Preview("__ex", new MemoryStream(Encoding.UTF8.GetBytes(ex.ToString())));
            }
        }

        private static string Describe(Control control)
        {
            var all = Descendants(control).ToList();
            var pdf = all.OfType<PdfDocumentView>().FirstOrDefault();
            if (pdf != null) return "- " + pdf.PageCount + " page(s)";
            var picture = all.OfType<PictureBox>().FirstOrDefault(p => p.Image != null);
            if (picture != null) return "- picture " + picture.Image.Width + "x" + picture.Image.Height;
            var text = all.OfType<TextBox>().FirstOrDefault();
            if (text != null) return "- text: " + text.Text.Split('\n')[0].Trim();
            var browser = all.OfType<WebBrowser>().FirstOrDefault();
            if (browser != null) return "- page: " + (browser.Url?.ToString() ?? "(blank)");
            return "";
        }

        private static System.Collections.Generic.IEnumerable<Control> Descendants(Control control) =>
            new[] { control }.Concat(control.Controls.Cast<Control>().SelectMany(Descendants));
    }
}

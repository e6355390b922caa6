using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using BitMiracle.LibTiff.Classic;
using PdfSharp.Pdf.IO;
using braraVio.Tests.Shared;
using Xunit;
using Timer = System.Windows.Forms.Timer;

namespace braraVio.AddOns.Dms.DirectScan.GuiLibrary.Tests
{
    /// <summary>
    /// The scan control as its host uses it: shown on a form, the scan and filing buttons pressed as
    /// a user does; the scanner is GdPicture's stand-in device reading the pages of a folder.
    /// </summary>
    public class ScanUserControlTests : IClassFixture<Display>
    {
        // The window, its control and the dialogs live on one thread of their own, as in a host.
        private static void OnUiThread(Action<ScanWindow> test)
            => UiThread.Run(() => { using (var window = new ScanWindow()) test(window); }, TimeSpan.FromMinutes(3), "The scan window did not finish.");

        private sealed class ScanWindow : IDisposable
        {
            public readonly string Folder = Path.Combine(Path.GetTempPath(), "scan-test-" + Guid.NewGuid().ToString("N"));
            public readonly ScanUserControl Control = new ScanUserControl { Dock = DockStyle.Fill };
            public readonly List<string> Dialogs = new List<string>();
            private readonly Form _form = new Form { Width = 800, Height = 700 };
            private readonly Timer _dismisser = new Timer { Interval = 200 };

            public ScanWindow()
            {
                Directory.CreateDirectory(Path.Combine(Folder, "scanner"));
                Environment.SetEnvironmentVariable("GDPICTURE_TWAIN_SOURCE", Path.Combine(Folder, "scanner"));
                // The control puts its folder on the Windows search path "Path", which Windows always has.
                Environment.SetEnvironmentVariable("Path", Environment.GetEnvironmentVariable("PATH"));
                // A message box answers as a user who closes it: Cancel, No, OK. The progress window
                // of a save closes by itself.
                _dismisser.Tick += (sender, e) =>
                {
                    foreach (var dialog in Application.OpenForms.Cast<Form>().Where(f => f != _form && !(f is ProgressWindow)).ToList())
                    {
                        Dialogs.Add(dialog.Text);
                        dialog.Close();
                    }
                };
                _dismisser.Start();
                _form.Controls.Add(Control);
                _form.Show();
                Application.DoEvents();
            }

            public void Dispose()
            {
                _dismisser.Dispose();
                _form.Dispose();
                Directory.Delete(Folder, true);
            }

            public void Page(string name, string text, int width, int height)
            {
                using (var bitmap = new Bitmap(width, height))
                {
                    using (var g = Graphics.FromImage(bitmap))
                    {
                        g.Clear(Color.White);
                        g.DrawString(text, new Font(FontFamily.GenericSansSerif, 28), Brushes.Black, 20, 20);
                    }
                    bitmap.Save(Path.Combine(Folder, "scanner", name), System.Drawing.Imaging.ImageFormat.Png);
                }
            }

            public T Member<T>(string name) => (T)typeof(ScanUserControl).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(Control);

            public void Click(string item)
            {
                var control = Member<object>(item);
                if (control is ToolStripSplitButton split) split.PerformButtonClick();
                else ((ToolStripItem)control).PerformClick();
                Application.DoEvents();
            }

            // Files the document as the user's "Ablage" button does and returns a copy of the file handed to the host.
            public string File2Host(string formatMenuItem)
            {
                Click(formatMenuItem);
                string copy = null;
                EventHandler<SaveDocumentToDatabaseEventArgs> handler = (sender, e) =>
                {
                    copy = Path.Combine(Folder, Path.GetFileName(e.FullpathOfFileToSave));
                    File.Copy(e.FullpathOfFileToSave, copy);
                };
                Control.SaveDocumentToDatabase += handler;
                Click("btnAblageSplit");
                Control.SaveDocumentToDatabase -= handler;
                return copy;
            }
        }

        [Fact]
        public void ScannedPagesAreFiledAsTiffAndPdfAndAPageTurns() => OnUiThread(window =>
        {
            window.Page("1.png", "Page one", 400, 300);
            window.Page("2.png", "Page two", 400, 300);

            window.Click("btnScan");
            Assert.Equal(2, window.Member<ListView>("listView1").Items.Count);
            var tiff = window.File2Host("tIFFToolStripMenuItem1");
            Assert.EndsWith(".TIFF", tiff);
            using (var file = Tiff.Open(tiff, "r"))
                Assert.Equal(2, file.NumberOfDirectories());

            // The feeder holds the pages again for the next document; the first page is turned.
            window.Click("btnScan");
            window.Member<ListView>("listView1").Items[0].Selected = true;
            Application.DoEvents();
            window.Click("bnRotateRight90");
            var pdf = window.File2Host("bildPDFToolStripMenuItem");
            Assert.EndsWith(".PDF", pdf);
            using (var document = PdfReader.Open(pdf, PdfDocumentOpenMode.Import))
            {
                Assert.Equal(2, document.PageCount);
                Assert.True(document.Pages[0].Width.Point < document.Pages[0].Height.Point);
                Assert.True(document.Pages[1].Width.Point > document.Pages[1].Height.Point);
            }
            Assert.Empty(window.Dialogs);
        });

        [Fact]
        public void AnEmptyFeederScansNothingAndNothingIsFiled() => OnUiThread(window =>
        {
            window.Click("btnScan");
            Assert.Equal(new[] { "braraVio DMS DirektScan" }, window.Dialogs);
            Assert.Empty(window.Member<ListView>("listView1").Items);

            var filed = false;
            window.Control.SaveDocumentToDatabase += (sender, e) => filed = true;
            window.Control.Save2Database(window.Control._fileName, 0);
            Assert.False(filed);
            Assert.Equal(2, window.Dialogs.Count);
        });
    }
}

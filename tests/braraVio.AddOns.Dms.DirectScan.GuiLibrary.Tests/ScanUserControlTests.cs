using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using BitMiracle.LibTiff.Classic;
using PdfSharp.Pdf.IO;
using Xunit;

namespace braraVio.AddOns.Dms.DirectScan.GuiLibrary.Tests
{
    /// <summary>
    /// The scan control as its host uses it: shown on a form, the scan and filing buttons pressed as
    /// a user does; the scanner is GdPicture's stand-in device reading the pages of a folder.
    /// </summary>
    public class ScanUserControlTests : IClassFixture<Display>, IDisposable
    {
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "scan-test-" + Guid.NewGuid().ToString("N"));
        private readonly Form _form = new Form { Width = 800, Height = 700 };
        private readonly ScanUserControl _control = new ScanUserControl { Dock = DockStyle.Fill };
        private readonly List<string> _dialogs = new List<string>();
        private readonly Timer _dismisser = new Timer { Interval = 200 };

        public ScanUserControlTests()
        {
            Directory.CreateDirectory(Path.Combine(_folder, "scanner"));
            Environment.SetEnvironmentVariable("GDPICTURE_TWAIN_SOURCE", Path.Combine(_folder, "scanner"));
            // The control puts its folder on the Windows search path "Path", which Windows always has.
            Environment.SetEnvironmentVariable("Path", Environment.GetEnvironmentVariable("PATH"));
            // A message box answers as a user who closes it: Cancel, No, OK.
            _dismisser.Tick += (sender, e) =>
            {
                foreach (var dialog in Application.OpenForms.Cast<Form>().Where(f => f != _form).ToList())
                {
                    _dialogs.Add(dialog.Text);
                    dialog.Close();
                }
            };
            _dismisser.Start();
            _form.Controls.Add(_control);
            _form.Show();
            Application.DoEvents();
        }

        public void Dispose()
        {
            _dismisser.Dispose();
            _form.Dispose();
            Directory.Delete(_folder, true);
        }

        private void Page(string name, string text, int width, int height)
        {
            using (var bitmap = new Bitmap(width, height))
            {
                using (var g = Graphics.FromImage(bitmap))
                {
                    g.Clear(Color.White);
                    g.DrawString(text, new Font(FontFamily.GenericSansSerif, 28), Brushes.Black, 20, 20);
                }
                bitmap.Save(Path.Combine(_folder, "scanner", name), System.Drawing.Imaging.ImageFormat.Png);
            }
        }

        private T Member<T>(string name) => (T)typeof(ScanUserControl).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(_control);

        private void Click(string item)
        {
            var control = Member<object>(item);
            if (control is ToolStripSplitButton split) split.PerformButtonClick();
            else ((ToolStripItem)control).PerformClick();
            Application.DoEvents();
        }

        // Files the document as the user's "Ablage" button does and returns a copy of the file handed to the host.
        private string File2Host(string formatMenuItem)
        {
            Click(formatMenuItem);
            string copy = null;
            EventHandler<SaveDocumentToDatabaseEventArgs> handler = (sender, e) =>
            {
                copy = Path.Combine(_folder, Path.GetFileName(e.FullpathOfFileToSave));
                File.Copy(e.FullpathOfFileToSave, copy);
            };
            _control.SaveDocumentToDatabase += handler;
            Click("btnAblageSplit");
            _control.SaveDocumentToDatabase -= handler;
            return copy;
        }

        [Fact]
        public void ScannedPagesAreFiledAsTiffAndPdfAndAPageTurns()
        {
            Page("1.png", "Page one", 400, 300);
            Page("2.png", "Page two", 400, 300);

            Click("btnScan");
            Assert.Equal(2, Member<ListView>("listView1").Items.Count);
            var tiff = File2Host("tIFFToolStripMenuItem1");
            Assert.EndsWith(".TIFF", tiff);
            using (var file = Tiff.Open(tiff, "r"))
                Assert.Equal(2, file.NumberOfDirectories());

            // The feeder holds the pages again for the next document; the first page is turned.
            Click("btnScan");
            Member<ListView>("listView1").Items[0].Selected = true;
            Application.DoEvents();
            Click("bnRotateRight90");
            var pdf = File2Host("bildPDFToolStripMenuItem");
            Assert.EndsWith(".PDF", pdf);
            using (var document = PdfReader.Open(pdf, PdfDocumentOpenMode.Import))
            {
                Assert.Equal(2, document.PageCount);
                Assert.True(document.Pages[0].Width.Point < document.Pages[0].Height.Point);
                Assert.True(document.Pages[1].Width.Point > document.Pages[1].Height.Point);
            }
            Assert.Empty(_dialogs);
        }

        [Fact]
        public void AnEmptyFeederScansNothingAndNothingIsFiled()
        {
            Click("btnScan");
            Assert.Equal(new[] { "braraVio DMS DirektScan" }, _dialogs);
            Assert.Empty(Member<ListView>("listView1").Items);

            var filed = false;
            _control.SaveDocumentToDatabase += (sender, e) => filed = true;
            _control.Save2Database(_control._fileName, 0);
            Assert.False(filed);
            Assert.Equal(2, _dialogs.Count);
        }
    }
}

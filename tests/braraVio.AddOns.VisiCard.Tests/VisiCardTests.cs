using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using braraVio.Interop.DbServer;
using braraVio.Tests.Shared;
using Xunit;

namespace braraVio.AddOns.VisiCard.Tests
{
    /// <summary>
    /// VisiCard as the CRM calls it: the database is handed over (which asks the licence), Scan
    /// takes a business card from the scanner (the stand-in's folder of images), reads it with
    /// tesseract and returns the text the user confirms. Behind the licence, OCRHelper's text.
    /// </summary>
    public class VisiCardTests : IClassFixture<Display>, IDisposable
    {
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "visicard-" + Guid.NewGuid().ToString("N"));

        public VisiCardTests()
        {
            Directory.CreateDirectory(Path.Combine(_folder, "scanner"));
            Environment.SetEnvironmentVariable("GDPICTURE_TWAIN_SOURCE", Path.Combine(_folder, "scanner"));
            // Form1 puts its folder on the Windows search path "Path", which Windows always has.
            Environment.SetEnvironmentVariable("Path", Environment.GetEnvironmentVariable("PATH"));
        }

        public void Dispose() => Directory.Delete(_folder, true);

        // A business card: the company indented on the first line, the name and the phone below.
        private string Card()
        {
            var file = Path.Combine(_folder, "scanner", "card.png");
            using (var bitmap = new Bitmap(900, 420))
            {
                using (var g = Graphics.FromImage(bitmap))
                using (var font = new Font(FontFamily.GenericSansSerif, 30))
                {
                    g.Clear(Color.White);
                    g.DrawString("ACME Corporation", font, Brushes.Black, 160, 40);
                    g.DrawString("Max Mustermann", font, Brushes.Black, 20, 160);
                    g.DrawString("Phone 0711 4711", font, Brushes.Black, 20, 280);
                }
                bitmap.Save(file, System.Drawing.Imaging.ImageFormat.Png);
            }
            return file;
        }

        private static T OnUiThread<T>(Func<T> test) => UiThread.Run(test, TimeSpan.FromMinutes(3), "Scan did not finish.");

        [Fact]
        public void TheOcrTextOfACardHasItsWordsAndRebuiltSpaces()
        {
            Card();
            var imaging = GdPictureHelper.GetImagingObject();
            int picture = imaging.CreateGdPictureImageFromFile(Path.Combine(_folder, "scanner", "card.png"));

            var text = OCRHelper.GetPictureOCR(picture);

            var lines = text.Split('\n');
            Assert.Equal(3, lines.Length);
            Assert.Equal("ACME Corporation", lines[0].Trim());
            Assert.Equal("Max Mustermann", lines[1].Trim());
            Assert.Equal("Phone 0711 4711", lines[2].Trim());
            // A line starts with one space for every 8 pixels of its left margin.
            Assert.InRange(lines[0].Length - lines[0].TrimStart().Length, 19, 21);
            Assert.InRange(lines[1].Length - lines[1].TrimStart().Length, 2, 3);
        }

        [Fact]
        public void WithoutTheAddOnLicenceScanReturnsTheWarningInPlaceOfTheText()
        {
            Card();
            var db = new ServerClass().Open("crm.odb", "ADMIN", "secret");
            var visiCard = new VisiCardComClass { DatabaseObject = db };
            Assert.Equal("LOGIN_NoLic", visiCard.GetLicenseState());

            var result = OnUiThread(() =>
            {
                // The user confirms the text with OK.
                var ok = new System.Windows.Forms.Timer { Interval = 300 };
                ok.Tick += (sender, e) =>
                {
                    foreach (var form in Application.OpenForms.OfType<Form1>().ToList())
                        form.Controls.Find("buttonOk", true).OfType<Button>().Single().PerformClick();
                };
                ok.Start();
                return visiCard.Scan();
            });

            Assert.StartsWith("Achtung! Die Textübergabe ist deaktiviert", result);
            Assert.Contains("'OSVISICARD'", result);
            Assert.True(File.Exists(visiCard.GetPictureName()));
            db.Close();
        }

        [Fact]
        public void AnEmptyScannerGivesNoText()
        {
            var visiCard = new VisiCardComClass();
            Assert.Equal("", OnUiThread(() => visiCard.Scan()));
        }
    }
}

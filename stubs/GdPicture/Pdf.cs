// Stand-in for GdPicture.NET's PDF output of multipage documents: an image PDF made with PDFsharp
// (served), one page per document page at its resolution; the text-and-image PDF is tesseract's
// searchable PDF of the pages. Title, author, subject, keywords and creator go into the document
// information. The PDF/A flag is taken, but no PDF/A conversion is made.
using System;
using System.Collections.Generic;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using PdfSharp.Drawing;
using PdfSharp.Pdf;
using PdfSharp.Pdf.IO;

namespace GdPicture
{
    public partial class GdPictureImaging
    {
        public GdPictureStatus PdfCreateFromMultipageTIFF(int imageId, string pdfFileName, bool pdfA, string title, string author, string subject, string keywords, string creator)
        {
            var image = Image(imageId);
            if (image == null) return _stat;
            try
            {
                using (var document = new PdfDocument())
                {
                    foreach (var page in image.Pages)
                    {
                        var pdfPage = document.AddPage();
                        pdfPage.Width = XUnit.FromPoint(page.Bitmap.Width * 72.0 / page.Resolution);
                        pdfPage.Height = XUnit.FromPoint(page.Bitmap.Height * 72.0 / page.Resolution);
                        using (var stream = new MemoryStream())
                        {
                            page.Bitmap.Save(stream, page.BitDepth <= 8 ? ImageFormat.Png : ImageFormat.Jpeg);
                            stream.Position = 0;
                            using (var xImage = XImage.FromStream(stream))
                            using (var gfx = XGraphics.FromPdfPage(pdfPage))
                                gfx.DrawImage(xImage, 0, 0, pdfPage.Width.Point, pdfPage.Height.Point);
                        }
                    }
                    SetInfo(document, title, author, subject, keywords, creator);
                    document.Save(pdfFileName);
                }
                return Stat(GdPictureStatus.OK);
            }
            catch (Exception)
            {
                return Stat(GdPictureStatus.PDFError);
            }
        }

        /// <summary>
        /// The charWhiteList argument is ignored in this stub, while GdPicture limits recognition
        /// to the listed characters; the dictionary and its path go to the Tesseract run as they
        /// are.
        /// </summary>
        public GdPictureStatus PdfOCRCreateFromMultipageTIFF(int imageId, TesseractDictionary dictionary, string dictionaryPath, string charWhiteList, string pdfFileName, bool pdfA, string title, string author, string subject, string keywords, string creator)
        {
            var image = Image(imageId);
            if (image == null) return _stat;
            string work = Path.Combine(Path.GetTempPath(), "gdpicture-pdf-" + Guid.NewGuid().ToString("N"));
            var files = new List<string>();
            try
            {
                for (int i = 0; i < image.Pages.Count; i++)
                {
                    files.Add(work + "-" + (i + 1) + ".png");
                    image.Pages[i].Bitmap.Save(files[i], ImageFormat.Png);
                }
                File.WriteAllLines(work + ".txt", files);
                if (!Tesseract.Run(work + ".txt", work, dictionary, dictionaryPath, "pdf"))
                    return Stat(GdPictureStatus.OCRError);
                using (var document = PdfReader.Open(work + ".pdf", PdfDocumentOpenMode.Modify))
                {
                    SetInfo(document, title, author, subject, keywords, creator);
                    document.Save(pdfFileName);
                }
                return Stat(GdPictureStatus.OK);
            }
            catch (Exception)
            {
                return Stat(GdPictureStatus.PDFError);
            }
            finally
            {
                foreach (var file in files.Concat(new[] { work + ".txt", work + ".pdf" })) if (File.Exists(file)) File.Delete(file);
            }
        }

        private static void SetInfo(PdfDocument document, string title, string author, string subject, string keywords, string creator)
        {
            document.Info.Title = title ?? "";
            document.Info.Author = author ?? "";
            document.Info.Subject = subject ?? "";
            document.Info.Keywords = keywords ?? "";
            document.Info.Creator = creator ?? "";
        }
    }
}

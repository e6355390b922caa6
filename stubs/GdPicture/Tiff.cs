// Stand-in for GdPicture.NET's multipage TIFF documents: a document is a list of pages with a
// current page; pages are selected, appended, swapped and deleted, and the document is read from and
// written to multipage TIFF files through LibTiff.NET (served), with the compression asked for.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Linq;
using BitMiracle.LibTiff.Classic;

namespace GdPicture
{
    public partial class GdPictureImaging
    {
        public int TiffCreateMultiPageFromFile(string filePath)
        {
            var pages = TiffFile.Read(filePath);
            if (pages == null) { Stat(GdPictureStatus.FileNotFound); return 0; }
            var image = new GdPictureImage { MultiPage = true };
            image.Pages.AddRange(pages);
            Stat(GdPictureStatus.OK);
            return GdPictureImage.Add(image);
        }

        // A new multipage document that holds copies of the pages of the image.
        public int TiffCreateMultiPageFromGdPictureImage(int imageId)
        {
            var source = Image(imageId);
            if (source == null) return 0;
            var image = new GdPictureImage { MultiPage = true };
            image.Pages.AddRange(source.Pages.Select(p => p.Clone()));
            return GdPictureImage.Add(image);
        }

        public GdPictureStatus TiffAppendPageFromGdPictureImage(int documentId, int imageId)
        {
            var document = Image(documentId);
            var source = Image(imageId);
            if (document == null || source == null || !document.MultiPage) return Stat(GdPictureStatus.InvalidParameter);
            document.Pages.Add(source.Current.Clone());
            return Stat(GdPictureStatus.OK);
        }

        public bool TiffIsMultiPage(int imageId) => Image(imageId)?.MultiPage ?? false;
        public bool TiffIsEditableMultiPage(int imageId) => TiffIsMultiPage(imageId);

        // A plain image has no TIFF pages: its page count is 0.
        public int TiffGetPageCount(int imageId)
        {
            var image = Image(imageId);
            return image != null && image.MultiPage ? image.Pages.Count : 0;
        }

        public int TiffGetCurrentPage(int imageId)
        {
            var image = Image(imageId);
            return image == null ? 0 : image.MultiPage ? image.CurrentPage : 1;
        }

        public GdPictureStatus TiffSelectPage(int imageId, int page)
        {
            var image = Image(imageId);
            if (image == null) return _stat;
            if (page < 1 || page > Math.Max(1, image.Pages.Count) || (!image.MultiPage && page != 1)) return Stat(GdPictureStatus.InvalidParameter);
            image.CurrentPage = page;
            return Stat(GdPictureStatus.OK);
        }

        public GdPictureStatus TiffDeletePage(int imageId, int page)
        {
            var image = Image(imageId);
            if (image == null || !image.MultiPage || page < 1 || page > image.Pages.Count) return Stat(GdPictureStatus.InvalidParameter);
            image.Pages[page - 1].Bitmap.Dispose();
            image.Pages.RemoveAt(page - 1);
            image.CurrentPage = Math.Max(1, Math.Min(image.CurrentPage, image.Pages.Count));
            return Stat(GdPictureStatus.OK);
        }

        public GdPictureStatus TiffSwapPages(int imageId, int page1, int page2)
        {
            var image = Image(imageId);
            if (image == null || !image.MultiPage || page1 < 1 || page2 < 1 || page1 > image.Pages.Count || page2 > image.Pages.Count)
                return Stat(GdPictureStatus.InvalidParameter);
            var swap = image.Pages[page1 - 1];
            image.Pages[page1 - 1] = image.Pages[page2 - 1];
            image.Pages[page2 - 1] = swap;
            return Stat(GdPictureStatus.OK);
        }

        public GdPictureStatus TiffSaveMultiPageToFile(int imageId, string filePath, TiffCompression compression)
        {
            var image = Image(imageId);
            if (image == null) return _stat;
            return Stat(TiffFile.Write(filePath, image.Pages, compression) ? GdPictureStatus.OK : GdPictureStatus.GenericError);
        }

        // The document is held in memory, so there is no file to close.
        public GdPictureStatus TiffCloseMultiPageFile(int imageId) => Stat(GdPictureStatus.OK);
    }

    internal static class TiffFile
    {
        public static List<GdPicturePage> Read(string path)
        {
            if (!System.IO.File.Exists(path)) return null;
            var pages = new List<GdPicturePage>();
            using (var tiff = Tiff.Open(path, "r"))
            {
                if (tiff == null) return null;
                do
                {
                    int width = tiff.GetField(TiffTag.IMAGEWIDTH)[0].ToInt();
                    int height = tiff.GetField(TiffTag.IMAGELENGTH)[0].ToInt();
                    int bits = (tiff.GetField(TiffTag.BITSPERSAMPLE)?[0].ToInt() ?? 1) * (tiff.GetField(TiffTag.SAMPLESPERPIXEL)?[0].ToInt() ?? 1);
                    float resolution = tiff.GetField(TiffTag.YRESOLUTION)?[0].ToFloat() ?? 200;
                    var raster = new int[width * height];
                    tiff.ReadRGBAImageOriented(width, height, raster, Orientation.TOPLEFT);
                    var bgr = new byte[width * height * 3];
                    for (int i = 0; i < raster.Length; i++)
                    {
                        bgr[i * 3] = (byte)Tiff.GetB(raster[i]);
                        bgr[i * 3 + 1] = (byte)Tiff.GetG(raster[i]);
                        bgr[i * 3 + 2] = (byte)Tiff.GetR(raster[i]);
                    }
                    // Every page is held as a 24-bit RGB bitmap, whatever its depth in the file,
                    // unlike GdPicture, which keeps the image's own pixel format; the file's bit
                    // depth is only recorded on the page.
                    var page = new GdPicturePage(new Bitmap(width, height, PixelFormat.Format24bppRgb), bits, resolution);
                    page.SetPixels(bgr);
                    pages.Add(page);
                }
                while (tiff.ReadDirectory());
            }
            return pages;
        }

        // Black-and-white pages are written as bilevel images (so that the CCITT fax compressions
        // apply), the others as RGB; compressions that LibTiff cannot write fall back to LZW.
        public static bool Write(string path, IList<GdPicturePage> pages, TiffCompression compression)
        {
            using (var tiff = Tiff.Open(path, "w"))
            {
                if (tiff == null) return false;
                for (int n = 0; n < pages.Count; n++)
                {
                    var page = pages[n];
                    int width = page.Bitmap.Width, height = page.Bitmap.Height;
                    bool bilevel = page.BitDepth == 1;
                    var pixels = page.GetPixels();
                    tiff.SetField(TiffTag.IMAGEWIDTH, width);
                    tiff.SetField(TiffTag.IMAGELENGTH, height);
                    tiff.SetField(TiffTag.ORIENTATION, Orientation.TOPLEFT);
                    tiff.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG);
                    tiff.SetField(TiffTag.XRESOLUTION, page.Resolution);
                    tiff.SetField(TiffTag.YRESOLUTION, page.Resolution);
                    tiff.SetField(TiffTag.RESOLUTIONUNIT, ResUnit.INCH);
                    tiff.SetField(TiffTag.SUBFILETYPE, FileType.PAGE);
                    tiff.SetField(TiffTag.PAGENUMBER, n, pages.Count);
                    tiff.SetField(TiffTag.COMPRESSION, CompressionOf(compression, bilevel));
                    if (bilevel)
                    {
                        tiff.SetField(TiffTag.BITSPERSAMPLE, 1);
                        tiff.SetField(TiffTag.SAMPLESPERPIXEL, 1);
                        tiff.SetField(TiffTag.PHOTOMETRIC, Photometric.MINISWHITE);
                        tiff.SetField(TiffTag.ROWSPERSTRIP, height);
                        var row = new byte[(width + 7) / 8];
                        for (int y = 0; y < height; y++)
                        {
                            Array.Clear(row, 0, row.Length);
                            for (int x = 0; x < width; x++)
                                if (pixels[(y * width + x) * 3] < 128) row[x / 8] |= (byte)(0x80 >> (x % 8));
                            tiff.WriteScanline(row, y);
                        }
                    }
                    else
                    {
                        tiff.SetField(TiffTag.BITSPERSAMPLE, 8);
                        tiff.SetField(TiffTag.SAMPLESPERPIXEL, 3);
                        tiff.SetField(TiffTag.PHOTOMETRIC, Photometric.RGB);
                        tiff.SetField(TiffTag.ROWSPERSTRIP, 16);
                        var row = new byte[width * 3];
                        for (int y = 0; y < height; y++)
                        {
                            for (int x = 0; x < width; x++)
                            {
                                int p = (y * width + x) * 3;
                                row[x * 3] = pixels[p + 2];
                                row[x * 3 + 1] = pixels[p + 1];
                                row[x * 3 + 2] = pixels[p];
                            }
                            tiff.WriteScanline(row, y);
                        }
                    }
                    tiff.WriteDirectory();
                }
            }
            return true;
        }

        private static Compression CompressionOf(TiffCompression compression, bool bilevel)
        {
            switch (compression)
            {
                case TiffCompression.TiffCompressionNONE: return Compression.NONE;
                case TiffCompression.TiffCompressionPACKBITS:
                case TiffCompression.TiffCompressionRLE: return Compression.PACKBITS;
                case TiffCompression.TiffCompressionADOBE_DEFLATE: return Compression.ADOBE_DEFLATE;
                case TiffCompression.TiffCompressionJPEG:
                case TiffCompression.TiffCompressionOJPEG: return bilevel ? Compression.CCITTFAX4 : Compression.JPEG;
                case TiffCompression.TiffCompressionCCITT3: return bilevel ? Compression.CCITTFAX3 : Compression.LZW;
                case TiffCompression.TiffCompressionCCITT4:
                case TiffCompression.TiffCompressionCCITTRLE:
                case TiffCompression.TiffCompressionCCITTRLEW: return bilevel ? Compression.CCITTFAX4 : Compression.LZW;
                default: return Compression.LZW;
            }
        }
    }
}

// Stand-in for GdPicture.NET's GdPictureImaging: licence registration, images from files and DIBs,
// clones and thumbnails, size and resolution, rotation, grey and black-and-white conversion,
// contrast, deskew, border and speck removal, text drawing and saving as JPEG, PNG, BMP, GIF and
// TIFF, all through System.Drawing. Every call leaves its status for GetStat.
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;

namespace GdPicture
{
    public partial class GdPictureImaging
    {
        private GdPictureStatus _stat = GdPictureStatus.OK;

        public GdPictureStatus GetStat() => _stat;

        private GdPictureStatus Stat(GdPictureStatus status) => _stat = status;

        // GdPicture's own licence registration: the keys are accepted as the vendor's SDK registers
        // them; the project's keys stay placeholders and none is made here.
        public bool SetLicenseNumber(string licenseNumber) { Stat(GdPictureStatus.OK); return true; }
        public bool SetLicenseNumberOCRTesseract(string licenseNumber) { Stat(GdPictureStatus.OK); return true; }

        private GdPictureImage Image(int imageId)
        {
            var image = GdPictureImage.Get(imageId);
            Stat(image == null ? GdPictureStatus.InvalidParameter : GdPictureStatus.OK);
            return image;
        }

        private GdPictureStatus OnPage(int imageId, Action<GdPicturePage> action)
        {
            var image = Image(imageId);
            if (image == null) return _stat;
            try
            {
                action(image.Current);
                return Stat(GdPictureStatus.OK);
            }
            catch (Exception)
            {
                return Stat(GdPictureStatus.GenericError);
            }
        }

        public int CreateGdPictureImageFromFile(string filePath)
        {
            if (!File.Exists(filePath)) { Stat(GdPictureStatus.FileNotFound); return 0; }
            try
            {
                // Read through a stream, so that the file name goes through the runtime's path handling.
                using (var stream = new MemoryStream(File.ReadAllBytes(filePath)))
                using (var source = System.Drawing.Image.FromStream(stream))
                {
                    var image = new GdPictureImage();
                    image.Pages.Add(new GdPicturePage(new Bitmap(source), BitDepthOf(source.PixelFormat), source.VerticalResolution));
                    Stat(GdPictureStatus.OK);
                    return GdPictureImage.Add(image);
                }
            }
            catch (Exception)
            {
                Stat(GdPictureStatus.UnknownImageFormat);
                return 0;
            }
        }

        // A packed DIB in memory (BITMAPINFOHEADER, colour table, bits) becomes a BMP file and is read.
        public int CreateGdPictureImageFromDIB(IntPtr dib)
        {
            if (dib == IntPtr.Zero) { Stat(GdPictureStatus.InvalidParameter); return 0; }
            int headerSize = Marshal.ReadInt32(dib);
            int width = Marshal.ReadInt32(dib, 4), height = Math.Abs(Marshal.ReadInt32(dib, 8));
            int bitCount = Marshal.ReadInt16(dib, 14), colorsUsed = Marshal.ReadInt32(dib, 32);
            int colors = bitCount <= 8 ? (colorsUsed != 0 ? colorsUsed : 1 << bitCount) : 0;
            int stride = ((width * bitCount + 31) / 32) * 4;
            int size = headerSize + colors * 4 + stride * height;
            var bmp = new byte[14 + size];
            bmp[0] = (byte)'B'; bmp[1] = (byte)'M';
            BitConverter.GetBytes(bmp.Length).CopyTo(bmp, 2);
            BitConverter.GetBytes(14 + headerSize + colors * 4).CopyTo(bmp, 10);
            Marshal.Copy(dib, bmp, 14, size);
            using (var stream = new MemoryStream(bmp))
            using (var source = System.Drawing.Image.FromStream(stream))
            {
                var image = new GdPictureImage();
                image.Pages.Add(new GdPicturePage(new Bitmap(source), bitCount, source.VerticalResolution));
                Stat(GdPictureStatus.OK);
                return GdPictureImage.Add(image);
            }
        }

        public int CreateClonedGdPictureImage(int imageId)
        {
            var image = Image(imageId);
            if (image == null) return 0;
            var clone = new GdPictureImage { MultiPage = image.MultiPage, CurrentPage = image.CurrentPage };
            clone.Pages.AddRange(image.Pages.Select(p => p.Clone()));
            return GdPictureImage.Add(clone);
        }

        public GdPictureStatus ReleaseGdPictureImage(int imageId)
            => Stat(GdPictureImage.Remove(imageId) ? GdPictureStatus.OK : GdPictureStatus.InvalidParameter);

        // The current page scaled into width x height on the background colour, as a new image.
        public int CreateThumbnailHQ(int imageId, int width, int height, Color backColor)
        {
            var image = Image(imageId);
            if (image == null) return 0;
            var page = image.Current.Bitmap;
            double scale = Math.Min((double)width / page.Width, (double)height / page.Height);
            int w = Math.Max(1, (int)(page.Width * scale)), h = Math.Max(1, (int)(page.Height * scale));
            var thumbnail = new Bitmap(width, height, PixelFormat.Format24bppRgb);
            using (var g = Graphics.FromImage(thumbnail))
            {
                g.Clear(backColor);
                g.InterpolationMode = InterpolationMode.HighQualityBicubic;
                g.DrawImage(page, (width - w) / 2, (height - h) / 2, w, h);
            }
            var result = new GdPictureImage();
            result.Pages.Add(new GdPicturePage(thumbnail, 24, image.Current.Resolution));
            return GdPictureImage.Add(result);
        }

        public Bitmap GetBitmapFromGdPictureImage(int imageId) => Image(imageId)?.Current.Bitmap;

        public int GetWidth(int imageId) => Image(imageId)?.Current.Bitmap.Width ?? 0;
        public int GetHeight(int imageId) => Image(imageId)?.Current.Bitmap.Height ?? 0;
        public float GetVerticalResolution(int imageId) => Image(imageId)?.Current.Resolution ?? 0;
        public int GetBitDepth(int imageId) => Image(imageId)?.Current.BitDepth ?? 0;

        internal static int BitDepthOf(PixelFormat format)
        {
            switch (format)
            {
                case PixelFormat.Format1bppIndexed: return 1;
                case PixelFormat.Format4bppIndexed: return 4;
                case PixelFormat.Format8bppIndexed: return 8;
                case PixelFormat.Format32bppArgb: case PixelFormat.Format32bppRgb: case PixelFormat.Format32bppPArgb: return 32;
                default: return 24;
            }
        }

        // Turned clockwise by quarter turns, then mirrored left to right for the FlipX values; the
        // pixels are moved here (libgdiplus' own RotateFlip is not used).
        public GdPictureStatus Rotate(int imageId, System.Drawing.RotateFlipType rotation) => OnPage(imageId, page =>
        {
            int turns = (int)rotation & 3;
            bool flip = ((int)rotation & 4) != 0;
            if (turns == 0 && !flip) return;
            int w = page.Bitmap.Width, h = page.Bitmap.Height;
            int nw = turns % 2 == 1 ? h : w, nh = turns % 2 == 1 ? w : h;
            var source = page.GetPixels();
            var target = new byte[source.Length];
            for (int y = 0; y < h; y++)
                for (int x = 0; x < w; x++)
                {
                    int nx, ny;
                    switch (turns)
                    {
                        case 1: nx = h - 1 - y; ny = x; break;
                        case 2: nx = w - 1 - x; ny = h - 1 - y; break;
                        case 3: nx = y; ny = w - 1 - x; break;
                        default: nx = x; ny = y; break;
                    }
                    if (flip) nx = nw - 1 - nx;
                    Buffer.BlockCopy(source, (y * w + x) * 3, target, (ny * nw + nx) * 3, 3);
                }
            var turned = new GdPicturePage(new Bitmap(nw, nh, PixelFormat.Format24bppRgb), page.BitDepth, page.Resolution);
            turned.SetPixels(target);
            page.Replace(turned.Bitmap);
        });

        public GdPictureStatus Rotate(int imageId, RotateFlipType rotation)
            => Rotate(imageId, (System.Drawing.RotateFlipType)(int)rotation);

        public GdPictureStatus ConvertTo8BppGrayScale(int imageId) => OnPage(imageId, page =>
        {
            var pixels = page.GetPixels();
            for (int i = 0; i < pixels.Length; i += 3)
                pixels[i] = pixels[i + 1] = pixels[i + 2] = Luminance(pixels, i);
            page.SetPixels(pixels);
            // Only the recorded depth changes. The bitmap stays Format24bppRgb with its three
            // channels made equal, so GetBitmapFromGdPictureImage and the savers see a 24-bit
            // image, unlike the SDK, whose conversion leaves the image in an 8-bit grey pixel
            // format.
            page.BitDepth = 8;
        });

        // Black and white by a threshold at the middle grey.
        public GdPictureStatus ConvertTo1Bpp(int imageId) => OnPage(imageId, page =>
        {
            var pixels = page.GetPixels();
            for (int i = 0; i < pixels.Length; i += 3)
                pixels[i] = pixels[i + 1] = pixels[i + 2] = Luminance(pixels, i) < 128 ? (byte)0 : (byte)255;
            page.SetPixels(pixels);
            // Here too only BitDepth changes. The bitmap stays Format24bppRgb, holding 0 or 255 in
            // every channel, unlike the SDK, whose conversion leaves the image in a 1-bit pixel
            // format.
            page.BitDepth = 1;
        });

        internal static byte Luminance(byte[] bgr, int i) => (byte)((bgr[i] * 114 + bgr[i + 1] * 587 + bgr[i + 2] * 299) / 1000);

        // Contrast from -100 to 100 around the middle grey.
        public GdPictureStatus SetContrast(int imageId, int contrast) => OnPage(imageId, page =>
        {
            double c = Math.Max(-100, Math.Min(100, contrast)) * 2.55;
            double factor = 259 * (c + 255) / (255 * (259 - c));
            var pixels = page.GetPixels();
            for (int i = 0; i < pixels.Length; i++)
                pixels[i] = (byte)Math.Max(0, Math.Min(255, factor * (pixels[i] - 128) + 128));
            page.SetPixels(pixels);
        });

        // Removes black dots of at most 2x2 pixels that have only white around them.
        public GdPictureStatus FxBitonalRemoveIsolatedDots2x2(int imageId) => OnPage(imageId, page =>
        {
            int w = page.Bitmap.Width, h = page.Bitmap.Height;
            var pixels = page.GetPixels();
            bool Black(int x, int y) => x >= 0 && y >= 0 && x < w && y < h && pixels[(y * w + x) * 3] < 128;
            var cleaned = (byte[])pixels.Clone();
            for (int y = 0; y < h - 1; y++)
                for (int x = 0; x < w - 1; x++)
                {
                    if (!(Black(x, y) || Black(x + 1, y) || Black(x, y + 1) || Black(x + 1, y + 1))) continue;
                    bool ringWhite = true;
                    for (int i = -1; i <= 2 && ringWhite; i++)
                        ringWhite = !Black(x + i, y - 1) && !Black(x + i, y + 2) && !Black(x - 1, y + i) && !Black(x + 2, y + i);
                    if (!ringWhite) continue;
                    for (int dy = 0; dy < 2; dy++)
                        for (int dx = 0; dx < 2; dx++)
                        {
                            int p = ((y + dy) * w + x + dx) * 3;
                            cleaned[p] = cleaned[p + 1] = cleaned[p + 2] = 255;
                        }
                }
            page.SetPixels(cleaned);
        });

        // Cuts away the dark rows and columns at the edges of the page.
        public GdPictureStatus CropBlackBordersEx(int imageId) => OnPage(imageId, page =>
        {
            int w = page.Bitmap.Width, h = page.Bitmap.Height;
            var pixels = page.GetPixels();
            bool DarkRow(int y) { long sum = 0; for (int x = 0; x < w; x++) sum += Luminance(pixels, (y * w + x) * 3); return sum / w < 64; }
            bool DarkColumn(int x, int top, int bottom) { long sum = 0; for (int y = top; y < bottom; y++) sum += Luminance(pixels, (y * w + x) * 3); return sum / Math.Max(1, bottom - top) < 64; }
            int t = 0, b = h, l = 0, r = w;
            while (t < b - 1 && DarkRow(t)) t++;
            while (b - 1 > t && DarkRow(b - 1)) b--;
            while (l < r - 1 && DarkColumn(l, t, b)) l++;
            while (r - 1 > l && DarkColumn(r - 1, t, b)) r--;
            if (t == 0 && l == 0 && b == h && r == w) return;
            page.Replace(page.Bitmap.Clone(new Rectangle(l, t, r - l, b - t), PixelFormat.Format24bppRgb));
        });

        // Finds the skew between -5 and 5 degrees whose row profile of dark pixels is sharpest and
        // turns the page back by it.
        public GdPictureStatus AutoDeskew(int imageId) => OnPage(imageId, page =>
        {
            int w = page.Bitmap.Width, h = page.Bitmap.Height, step = Math.Max(1, Math.Max(w, h) / 600);
            var pixels = page.GetPixels();
            var dark = new System.Collections.Generic.List<Point>();
            for (int y = 0; y < h; y += step)
                for (int x = 0; x < w; x += step)
                    if (Luminance(pixels, (y * w + x) * 3) < 128) dark.Add(new Point(x, y));
            if (dark.Count == 0) return;
            double best = 0, bestScore = double.MinValue;
            for (double angle = -5; angle <= 5.001; angle += 0.25)
            {
                double tan = Math.Tan(angle * Math.PI / 180);
                var rows = new System.Collections.Generic.Dictionary<int, int>();
                foreach (var p in dark)
                {
                    int row = (int)Math.Round((p.Y - p.X * tan) / step);
                    rows[row] = rows.TryGetValue(row, out var n) ? n + 1 : 1;
                }
                double score = rows.Values.Sum(n => (double)n * n);
                if (score > bestScore + 1e-9) { bestScore = score; best = angle; }
            }
            if (Math.Abs(best) < 0.25) return;
            var turned = new Bitmap(w, h, PixelFormat.Format24bppRgb);
            using (var g = Graphics.FromImage(turned))
            {
                g.Clear(Color.White);
                g.InterpolationMode = InterpolationMode.HighQualityBicubic;
                g.TranslateTransform(w / 2f, h / 2f);
                g.RotateTransform((float)-best);
                g.TranslateTransform(-w / 2f, -h / 2f);
                g.DrawImage(page.Bitmap, 0, 0, w, h);
            }
            page.Replace(turned);
        });

        public GdPictureStatus DrawText(int imageId, string text, int dstLeft, int dstTop, int fontSize, FontStyle fontStyle, Color textColor, string fontName, bool antiAlias)
            => OnPage(imageId, page =>
            {
                using (var g = Graphics.FromImage(page.Bitmap))
                using (var font = new Font(fontName, Math.Max(1, fontSize), (System.Drawing.FontStyle)(int)fontStyle, GraphicsUnit.Point))
                using (var brush = new SolidBrush(textColor))
                {
                    g.TextRenderingHint = antiAlias ? System.Drawing.Text.TextRenderingHint.AntiAlias : System.Drawing.Text.TextRenderingHint.SingleBitPerPixelGridFit;
                    g.DrawString(text, font, brush, dstLeft, dstTop);
                }
            });

        public GdPictureStatus SaveAsJPEG(int imageId, string filePath) => SaveAsJPEG(imageId, filePath, 75);

        public GdPictureStatus SaveAsJPEG(int imageId, string filePath, int quality) => OnPage(imageId, page =>
        {
            var encoder = ImageCodecInfo.GetImageEncoders().First(e => e.FormatID == ImageFormat.Jpeg.Guid);
            using (var parameters = new EncoderParameters(1))
            {
                parameters.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.Quality, (long)Math.Max(1, Math.Min(100, quality)));
                using (var file = File.Create(filePath)) page.Bitmap.Save(file, encoder, parameters);
            }
        });

        public GdPictureStatus SaveAsPNG(int imageId, string filePath) => OnPage(imageId, page => Save(page, filePath, ImageFormat.Png));
        public GdPictureStatus SaveAsBMP(int imageId, string filePath) => OnPage(imageId, page => Save(page, filePath, ImageFormat.Bmp));
        public GdPictureStatus SaveAsGIF(int imageId, string filePath) => OnPage(imageId, page => Save(page, filePath, ImageFormat.Gif));

        private static void Save(GdPicturePage page, string filePath, ImageFormat format)
        {
            using (var file = File.Create(filePath)) page.Bitmap.Save(file, format);
        }

        // The current page as a one-page TIFF file.
        public GdPictureStatus SaveAsTIFF(int imageId, string filePath, TiffCompression compression)
        {
            var image = Image(imageId);
            if (image == null) return _stat;
            return Stat(TiffFile.Write(filePath, new[] { image.Current }, compression) ? GdPictureStatus.OK : GdPictureStatus.GenericError);
        }

        /// <summary>
        /// jpegQuality is ignored, so this call acts just like the three-argument overload. The SDK
        /// instead uses the value as the JPEG quality when the TIFF is JPEG-compressed.
        /// </summary>
        public GdPictureStatus SaveAsTIFF(int imageId, string filePath, TiffCompression compression, int jpegQuality)
            => SaveAsTIFF(imageId, filePath, compression);
    }
}

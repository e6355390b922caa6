// Stand-in for GdPicture's image handles: every image the SDK creates lives in one table of the
// process under an integer id, as the real SDK's handles do, so the viewer and every imaging object
// reach the same images. An image is one page (a plain image) or a list of pages (a multipage
// document); each page is a 24-bit bitmap with the bit depth and resolution that it stands for.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace GdPicture
{
    internal sealed class GdPicturePage
    {
        public Bitmap Bitmap;
        public int BitDepth = 24;
        public float Resolution = 200;

        public GdPicturePage(Bitmap bitmap, int bitDepth, float resolution)
        {
            Bitmap = To24Bpp(bitmap);
            BitDepth = bitDepth;
            Resolution = resolution > 0 ? resolution : 200;
        }

        public GdPicturePage Clone() => new GdPicturePage(new Bitmap(Bitmap), BitDepth, Resolution);

        // Indexed and other formats become 24-bit RGB, so that drawing and filters work on every page.
        public static Bitmap To24Bpp(Image image)
        {
            var bitmap = new Bitmap(image.Width, image.Height, PixelFormat.Format24bppRgb);
            using (var g = Graphics.FromImage(bitmap))
            {
                g.Clear(Color.White);
                g.DrawImage(image, new Rectangle(0, 0, image.Width, image.Height));
            }
            return bitmap;
        }

        // Reads and writes the pixels as BGR bytes, row after row without padding.
        public byte[] GetPixels()
        {
            var data = Bitmap.LockBits(new Rectangle(0, 0, Bitmap.Width, Bitmap.Height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb);
            try
            {
                var pixels = new byte[Bitmap.Width * Bitmap.Height * 3];
                for (int y = 0; y < Bitmap.Height; y++)
                    Marshal.Copy(data.Scan0 + y * data.Stride, pixels, y * Bitmap.Width * 3, Bitmap.Width * 3);
                return pixels;
            }
            finally { Bitmap.UnlockBits(data); }
        }

        public void SetPixels(byte[] pixels)
        {
            var data = Bitmap.LockBits(new Rectangle(0, 0, Bitmap.Width, Bitmap.Height), ImageLockMode.WriteOnly, PixelFormat.Format24bppRgb);
            try
            {
                for (int y = 0; y < Bitmap.Height; y++)
                    Marshal.Copy(pixels, y * Bitmap.Width * 3, data.Scan0 + y * data.Stride, Bitmap.Width * 3);
            }
            finally { Bitmap.UnlockBits(data); }
        }

        public void Replace(Bitmap bitmap)
        {
            var old = Bitmap;
            Bitmap = bitmap.PixelFormat == PixelFormat.Format24bppRgb ? bitmap : To24Bpp(bitmap);
            old.Dispose();
        }
    }

    internal sealed class GdPictureImage
    {
        public readonly List<GdPicturePage> Pages = new List<GdPicturePage>();
        public bool MultiPage;
        public int CurrentPage = 1;

        public GdPicturePage Current => Pages[Math.Max(1, Math.Min(CurrentPage, Pages.Count)) - 1];

        private static readonly Dictionary<int, GdPictureImage> Table = new Dictionary<int, GdPictureImage>();
        private static int _lastId;

        public static int Add(GdPictureImage image)
        {
            lock (Table)
            {
                Table[++_lastId] = image;
                return _lastId;
            }
        }

        public static GdPictureImage Get(int id)
        {
            lock (Table) return Table.TryGetValue(id, out var image) ? image : null;
        }

        public static bool Remove(int id)
        {
            lock (Table)
            {
                if (!Table.TryGetValue(id, out var image)) return false;
                Table.Remove(id);
                foreach (var page in image.Pages) page.Bitmap.Dispose();
                return true;
            }
        }
    }
}

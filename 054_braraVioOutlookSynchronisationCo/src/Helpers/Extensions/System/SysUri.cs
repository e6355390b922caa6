/*
 * Loads a bitmap from a URI and freezes it when possible, because a frozen image can be used from
 * any thread; otherwise it stays tied to the creating thread.
 */
using System;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System
{
    public static class SysUri
    {
        #region Methods

        public static ImageSource LoadFrozen(this Uri uri)
        {
            var bitmap = new BitmapImage();
            bitmap.BeginInit();
            bitmap.UriSource = uri;
            bitmap.EndInit();
            if (bitmap.CanFreeze)
            {
                bitmap.Freeze();
            }

            return bitmap;
        }

        #endregion
    }
}

using System;
using GdPicture;

namespace braraVio.AddOns.VisiCard{
    /// <summary>
    /// Scans one card from the TWAIN source into the shared imaging object. The source is the one
    /// named by SetTwainSource2Use, else the default source; _Properties shows the scanner's own
    /// dialog before the scan.
    /// </summary>
    class ScanHelper{
        public static string _TwainSourceName2Use = "";
        public static string _PictureName = "";
        public static Boolean _Properties = false;

        // Returns the image id of the scanned card, or 0 when no source or no page was there.
        public static int GetScan(){
            GdPictureHelper.GetOptionsFromSettings();
            GdPictureImaging obj = GdPictureHelper.GetImagingObject();
            IntPtr hwnd = IntPtr.Zero;

            bool opened = String.IsNullOrEmpty(_TwainSourceName2Use)
                ? obj.TwainOpenDefaultSource(hwnd)
                : obj.TwainOpenSource(hwnd, _TwainSourceName2Use);
            if (!opened) return 0;

            obj.TwainSetHideUI(!_Properties);
            obj.TwainSetXferCount(1);
            int iImageId = obj.TwainAcquireToGdPictureImage(hwnd);

            // The session ends with the scan, so the next Scan call finds the card in the source again.
            obj.TwainCloseSource();
            obj.TwainCloseSourceManager(hwnd);
            return iImageId;
        }
    }
}

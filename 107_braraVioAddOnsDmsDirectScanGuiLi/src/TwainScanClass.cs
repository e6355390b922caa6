using System;
using System.Drawing;
using System.Windows.Forms;
using GdPicture;

namespace braraVio.AddOns.Dms.DirectScan.GuiLibrary
{
    /// <summary>
    /// One TWAIN scan through GdPicture into a multipage document: takes the pages of the open
    /// source (one transfer, or every page the feeder holds while the source stays ready), turns them
    /// as the rotation options say, stamps the demo notice without the OSDDS licence and hands the
    /// document id to OnComplete; a failed transfer goes to OnError.
    /// </summary>
    public class TwainScanClass
    {
        public delegate void OnCompleteEventHandler(int documentId);
        public delegate void OnErrorEventHandler(string message);

        public event OnCompleteEventHandler OnComplete;
        public event OnErrorEventHandler OnError;

        /// <summary>
        /// A document id of 0 starts a new document; otherwise the pages are appended to it.
        /// </summary>
        public void Init(GdPictureImaging imaging, int documentId, Control owner, bool licOSDDS, bool multiPage, bool duplex, bool rotate90, bool rotate180)
        {
            do
            {
                int imageId = imaging.TwainAcquireToGdPictureImage(owner.Handle);
                if (imageId == 0)
                {
                    imaging.TwainCloseSource();
                    if (OnError != null) OnError("Kein Bild vom Scanner erhalten (" + imaging.TwainGetLastConditionCode() + ")");
                    return;
                }

                // 90 and 180 degrees together turn the page once by 270 degrees.
                if (rotate90 && rotate180) imaging.Rotate(imageId, System.Drawing.RotateFlipType.Rotate270FlipNone);
                else if (rotate90) imaging.Rotate(imageId, System.Drawing.RotateFlipType.Rotate90FlipNone);
                else if (rotate180) imaging.Rotate(imageId, System.Drawing.RotateFlipType.Rotate180FlipNone);

                if (documentId == 0)
                {
                    documentId = imaging.TiffCreateMultiPageFromGdPictureImage(imageId);
                }
                else
                {
                    imaging.TiffAppendPageFromGdPictureImage(documentId, imageId);
                }
                imaging.ReleaseGdPictureImage(imageId);

                // The new page is the last one; the demo notice is drawn on it, sized as the EZTwain scan does.
                imaging.TiffSelectPage(documentId, imaging.TiffGetPageCount(documentId));
                if (!licOSDDS)
                {
                    int resolution = Convert.ToInt16(imaging.GetVerticalResolution(documentId));
                    double height = imaging.GetHeight(documentId) / 5 * imaging.GetHeight(documentId) / imaging.GetWidth(documentId);
                    double width = imaging.GetWidth(documentId) / 25 * 300 / resolution;
                    imaging.DrawText(documentId, "   braraVio\r\n DirektScan\r\nDemolizenz", 10, Convert.ToInt16(height), Convert.ToInt16(width), GdPicture.FontStyle.FontStyleRegular, Color.LightBlue, "Arial", false);
                }
            }
            while (multiPage && imaging.TwainGetState() == TwainStatus.TWAIN_TRANSFER_READY);

            imaging.TwainCloseSource();
            if (OnComplete != null) OnComplete(documentId);
        }
    }
}

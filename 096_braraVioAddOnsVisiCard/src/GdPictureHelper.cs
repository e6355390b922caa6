/*
 * Keeps one shared GdPicture imaging object for the process, which is created and licensed the
 * first time the type is used, and offers helpers around it. CheckStatus turns a non-OK status on
 * that object into an exception, and callers use it after library calls. SavePicture2File writes
 * an image id to a new temporary file with the requested extension. The two settings methods copy
 * rotation and scan options between the application settings and static flags in OCRHelper and
 * ScanHelper.
 */
using System;
using GdPicture;
using System.IO;

namespace braraVio.AddOns.VisiCard{
    class GdPictureHelper{
        
        /// <summary>
        /// Built by the static field initializer, so both licenses are set and sDllLocation is
        /// filled before any member of this class runs. A license status failure surfaces as a type
        /// initialization exception.
        /// </summary>
        private static GdPictureImaging _GdPictureImaging = CreateGdPictureImagingObject();
        public static string sDllLocation;

        public static GdPictureImaging GetImagingObject(){
            return _GdPictureImaging;
        }
        private static GdPictureImaging CreateGdPictureImagingObject(){
            GdPicture.GdPictureImaging obj = new GdPicture.GdPictureImaging();
            
            obj.SetLicenseNumber("YOUR-GDPICTURE-LICENSE-KEY");
            CheckStatus(obj);

            obj.SetLicenseNumberOCRTesseract("YOUR-TESSERACT-OCR-LICENSE-KEY");
            CheckStatus(obj);

            // OCRHelper builds its dictionary folder from this library assembly path.
            sDllLocation = obj.GetType().Assembly.Location.ToString();

            return obj;
        }

        public static void CheckStatus(GdPictureImaging p){
            if (p.GetStat() != GdPictureStatus.OK){
                throw new System.Exception(String.Format("GdPicture-Fehler: {0}",p.GetStat().ToString()));
            }
        }
    
        public static void LogImageFile(GdPicture.GdPictureImaging p, int iImageId){
        }
        public static string SavePicture2File(GdPicture.GdPictureImaging p, int iImageId, string sExtention){
            // GeneriereTmpFileName
            string tmpFilePath = System.IO.Path.GetTempFileName();
            // GetTempFileName creates an empty file. The image is written to that name plus the
            // extension, and the empty file is then deleted. If the extension matches none of the
            // six below, nothing is written, but the path is still returned.
            string OldfilePath = tmpFilePath;
            tmpFilePath = tmpFilePath + sExtention;

            // save to tmp file
            if (sExtention == ".png") p.SaveAsPNG(iImageId, tmpFilePath);
            if (sExtention == ".tif") p.SaveAsTIFF(iImageId, tmpFilePath, TiffCompression.TiffCompressionNONE, 100);
            if (sExtention == ".tiff") p.SaveAsTIFF(iImageId, tmpFilePath, TiffCompression.TiffCompressionNONE, 100);
            if (sExtention == ".jpg") p.SaveAsJPEG(iImageId, tmpFilePath);
            if (sExtention == ".bmp") p.SaveAsBMP(iImageId, tmpFilePath);
            if (sExtention == ".gif") p.SaveAsGIF(iImageId, tmpFilePath);

            System.IO.File.Delete(OldfilePath);
        
            return tmpFilePath;
        }
        // Get options from the application settings
        public static void GetOptionsFromSettings(){
            
            OCRHelper._Drew90 = false;
            OCRHelper._AutoDrew = false;
            ScanHelper._Properties = false;

            braraVio.AddOns.VisiCard.Properties.Settings s = braraVio.AddOns.VisiCard.Properties.Settings.Default;
            
            // Reload rereads the stored values. The flags were set to false first, so they keep
            // that value if reading fails.
            s.Reload();

            OCRHelper._Drew90 = s.NeunzigGrad;
            OCRHelper._AutoDrew = s.AutoDrehen;
            ScanHelper._Properties = s.SProperties;            
        }
        // Save options to the application settings
        public static void SetOptionsToSettings(){

            braraVio.AddOns.VisiCard.Properties.Settings s = braraVio.AddOns.VisiCard.Properties.Settings.Default;
            
            s.AutoDrehen = OCRHelper._AutoDrew;
            s.NeunzigGrad = OCRHelper._Drew90;
            s.SProperties = ScanHelper._Properties;
            // Save persists the three flags, so the next GetOptionsFromSettings call reads them
            // back.
            s.Save();
        }
        
    }
  
}

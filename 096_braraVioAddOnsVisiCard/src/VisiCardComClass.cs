/*
 * Exposes scanning, recognition and license queries to COM clients, mostly by reading or writing
 * static fields of ScanHelper, OCRHelper and LicenseHelper. Scan runs the whole flow: it gets an
 * image, recognizes it, shows it in a Form1 that stays alive for the whole object, and returns the
 * dialog's text. Setting DatabaseObject runs the license check that decides whether Form1 passes
 * the recognized text on.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using GdPicture;

namespace braraVio.AddOns.VisiCard
{
    [ClassInterface(ClassInterfaceType.None), Guid("5DC75FB5-1F5B-4ef8-920A-1A219B490DA1")]
    [ComVisible(true), ComDefaultInterface(typeof(VisiCardComInterface))]

    public class VisiCardComClass : VisiCardComInterface
    {
        public braraVio.Interop.DbServer.Database _database;
        public braraVio.Interop.DbServer.User usr;
        // COM-Interace write Name for Twain-source
        public void SetTwainSource2Use(string Quelle)
        {
            ScanHelper._TwainSourceName2Use = Quelle;
        }
        public string GetPictureName()
        {
            return ScanHelper._PictureName;
        }
        public void SetPictureName(string _PictureName)
        {
            ScanHelper._PictureName = _PictureName;
        }
        public string GetOCRDir()
        {
            return OCRHelper._OCRdirName;
        }

        //COM-Interface to scan the picture 
        public string _fileName = @"c:\Daten\test.jpg";
        public string _dirName = @".\Dictionary";
        /// <summary>
        /// Created together with this object, so the Path change in Form1's constructor happens at
        /// that point, and the same window is reused on every Scan.
        /// </summary>
        Form1 Win = new Form1();
        public string _result = "";
        
        public string Scan()
        {
            string sResult = "";
            int PicID = ScanHelper.GetScan();
            // When the id is not positive, the method returns an empty string without showing the
            // dialog.
            if (PicID > 0)
            {
                Win.ShowText(@"");
                
                string sText = OCRHelper.GetPictureOCR(PicID);
                
                Win.ShowText(sText);
                // Shown after recognition, because GetPictureOCR rotates this image. The dialog
                // therefore shows, and Ok saves, the winning orientation.
                Win.ShowPicture(PicID);
                Win.ShowDialog();
                sResult = Win.GetText();
            }
            return sResult;
        }
        public string GetLicenseState()
        {
            return LicenseHelper._AddOnLicenseState.ToString();            
        }
        public string GetLicenseName()
        {
            return LicenseHelper._sLicenseName;
        }
        public braraVio.Interop.DbServer.Database DatabaseObject
        {
            set
            {
                _database = value;
                LicenseHelper.CheckAddOnLicenseOK(_database);
            }
        }
 
    }
}

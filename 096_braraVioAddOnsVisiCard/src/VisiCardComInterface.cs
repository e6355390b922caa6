using System;
using System.Runtime.InteropServices;

namespace braraVio.AddOns.VisiCard
{
    /// <summary>
    /// Defines a COM interface for scanning a picture and performs OCR 
    /// </summary>
    [Guid("5DC75FB5-1F5B-4ef8-920A-1C819B480DC1"), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface VisiCardComInterface
    {
        /// <summary>
        /// Scan picture with twain scanner
        /// </summary>
        /// <returns>OCR text from picture</returns>
        string Scan();
        /// <summary>
        /// write name fm twain scanner
        /// </summary>
        /// <param name="Quelle">twain scanner name</param>
        void SetTwainSource2Use(string Quelle);
        /// <summary>
        /// return picture name
        /// </summary>
        /// <returns>picture name</returns>
        string GetPictureName();
        /// <summary>
        /// get AddOn-license state 
        /// </summary>
        /// <returns>AddOn-license state as string</returns>
        string GetLicenseState();
        /// <summary>
        /// get AddOn license name, necessery for the AddOn license key
        /// </summary>
        /// <returns>AddOn license name as string</returns>
        string GetLicenseName();
        /// <summary>
        /// GetOCRDir returns directory with tesseract dictionaries
        /// </summary>
        /// <returns>directory with tesseract dictionaries</returns>
        string GetOCRDir();
        /// <summary>
        /// Take database reference from Vis/Humi
        /// </summary>
        /// <value>
        /// Database reference form Vis/Humi
        /// </value>
      braraVio.Interop.DbServer.Database DatabaseObject
        {
            set;
        }
   }
}

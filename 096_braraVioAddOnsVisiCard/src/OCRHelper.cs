/*
 * Recognizes text in a scanned image with the Tesseract plug-in of the shared GdPicture object,
 * and picks the orientation that yields the most word characters. GetPictureOCR works on a clone.
 * It may first turn the clone 90 degrees, and FindRotation keeps the best text together with a
 * rotation label. With _AutoDrew set, the clone is turned three more times and each orientation is
 * tested. OcrPic rebuilds the layout in CorrectSpaces from the plug-in's per-character data. The
 * winning rotation is then applied to the caller's image.
 */
using System;
using System.Collections.Generic;
using GdPicture;
using System.IO;

namespace braraVio.AddOns.VisiCard{
    class OCRHelper{
         // struct to find the rotation of the picture, where the most charactes found
        struct MaxValueType
        {
            /// <summary>
            /// Holds the best text seen so far, its word-character count, and the rotation label
            /// that produced it. GetPictureOCR starts it at empty text, zero and no rotation.
            /// </summary>
            string Txt;
            int iMx;
            GdPicture.RotateFlipType Rota;
            // set/get for Text
            public string Text
            {
                get
                {
                    return Txt;
                }
                set
                {
                    Txt = value;
                }
            }
            // set/get for iMax
            public int iMax
            {
                get
                {
                    return iMx;
                }
                set
                {
                    iMx = value;
                }
            }
            //set/get for Rotation
            public GdPicture.RotateFlipType Rotation
            {
                get
                {
                    return Rota;
                }
                set
                {
                    Rota = value;
                }
            }
        }
        //detailed description about the found charaters
         struct OcrDetails
         {
             /// <summary>
             /// Per-character record filled by CorrectSpaces: number, code, line, spaces before the
             /// character, box edges, the character itself and its confidence.
             /// </summary>
             int CNum, CCd, CLn, CSp, CBot, CTp, CLft, CRgt;
             char CChr;
             float CCon;
            // set/get for CharNumber
             public int CNumber
             {
                 get
                 {
                     return CNum;
                 }
                 set
                 {
                     CNum = value;
                 }
             }
            // set/get for CharCode
             public int CCode
             {
                 get
                 {
                     return CCd;
                 }
                 set
                 {
                     CCd = value;
                 }
             }
            // set/get for CharChar
             public char CChar
             {
                 get
                 {
                     return CChr;
                 }
                 set
                 {
                     CChr = value;
                 }
             }
            // set/get for CharConfidence
             public float CConfidence
             {
                 get
                 {
                     return CCon;
                 }
                 set
                 {
                     CCon = value;
                 }
             }
            // set/get for CharLine
             public int CLine
             {
                 get
                 {
                     return CLn;
                 }
                 set
                 {
                     CLn = value;
                 }
             }
            // set/get for CharSpaces
             public int CSpaces
             {
                 get
                 {
                     return CSp;
                 }
                 set
                 {
                     CSp = value;
                 }
             }
            // set/get for CharBottom
             public int CBottom
             {
                 get
                 {
                     return CBot;
                 }
                 set
                 {
                     CBot = value;
                 }
             }
            // set/get for CharTop
             public int CTop
             {
                 get
                 {
                     return CTp;
                 }
                 set
                 {
                     CTp = value;
                 }
             }
            // set/get for CharLeft
             public int CLeft
             {
                 get
                 {
                     return CLft;
                 }
                 set
                 {
                     CLft = value;
                 }
             }
            // set/get for CharRight
             public int CRight
             {
                 get
                 {
                     return CRgt;
                 }
                 set
                 {
                     CRgt = value;
                 }
             }
            // init with this value
             public int init
             {
                 set
                 {
                     // Writing any value sets every field to it, so init = 0 clears the record
                     // that is reused for each character. The char field becomes (char)value.
                     CNumber = value;
                     CCode = value;
                     CChar = (char)value;
                     CConfidence = value;
                     CLine = value;
                     CSpaces = value;
                     CBottom = value;
                     CTop = value;
                     CLeft = value;
                     CRight = value;
                 }
             }
         }
         //variables
         public static Boolean _AutoDrew = false;
         /// <summary>
         /// _Drew90 turns the clone 90 degrees before the first recognition, and _AutoDrew adds
         /// tests at the other three quarter turns. GdPictureHelper loads both flags from settings.
         /// </summary>
         public static Boolean _Drew90 = false;
         /// <summary>
         /// Set during type initialization. GetWorkdirectory reads GdPictureHelper.sDllLocation, so
         /// GdPictureHelper initializes first. If the check image cannot be loaded, the exception
         /// surfaces when OCRHelper is first used.
         /// </summary>
         public static string _OCRdirName = GetWorkdirectory();
         static string result = "";
         /// <summary>
         /// Every recognition call uses this English dictionary.
         /// </summary>
         static TesseractDictionary oTesseractDictionary = TesseractDictionary.TesseractDictionaryEnglish;
         /// <summary>
         /// One static record is reused for each character. Because it is a struct, each Add to
         /// aOcrDetails stores a copy.
         /// </summary>
         static OcrDetails OcrDetail;
         static List<OcrDetails>aOcrDetails = new List<OcrDetails>();


         //Function to get the OCR-text from a GdPicture-image
        public static string GetPictureOCR(int _documentID)
        {
            MaxValueType MaxV = new MaxValueType();
            MaxV.Text = "";
            MaxV.iMax = 0;
            MaxV.Rotation = RotateFlipType.RotateNoneFlipNone;
            GdPicture.GdPictureImaging obj = GdPictureHelper.GetImagingObject();
            // clone the picture for using it more than once
            int LoadedImageID = obj.CreateClonedGdPictureImage(_documentID);
            // rotate the picture 90 degrees
            if (_Drew90)
            {
                // The label records the first turn so the same rotation can be applied to the
                // original image at the end.
                MaxV.Rotation = RotateFlipType.Rotate90FlipNone;
                obj.Rotate(LoadedImageID, RotateFlipType.Rotate90FlipNone);
            }
            ApplyImageFilters(LoadedImageID);

            //get OCR text
            MaxV = FindRotation(MaxV, LoadedImageID, MaxV.Rotation);

            // Auto rotate 
            if (_AutoDrew)
            {
                // Each step adds 90 degrees to the clone, and the label passed is the clone's
                // total rotation measured from the original. With _Drew90 set, the labels include
                // the clone's first 90 degree turn.
                obj.Rotate(LoadedImageID, RotateFlipType.Rotate90FlipNone);
                GdPictureHelper.CheckStatus(obj);
                // Without _Drew90, the clone stands at 90, 180 and 270 degrees after these turns.
                // With _Drew90, it stands at 180, 270 and 360 degrees, so the third label is no
                // rotation.
                MaxV = FindRotation(MaxV, LoadedImageID, _Drew90 ? RotateFlipType.Rotate180FlipNone : RotateFlipType.Rotate90FlipNone);

                obj.Rotate(LoadedImageID, RotateFlipType.Rotate90FlipNone);
                GdPictureHelper.CheckStatus(obj);
                MaxV = FindRotation(MaxV, LoadedImageID, _Drew90 ? RotateFlipType.Rotate270FlipNone : RotateFlipType.Rotate180FlipNone);
                
                obj.Rotate(LoadedImageID, RotateFlipType.Rotate90FlipNone);
                GdPictureHelper.CheckStatus(obj);
                MaxV = FindRotation(MaxV, LoadedImageID, _Drew90 ? RotateFlipType.RotateNoneFlipNone : RotateFlipType.Rotate270FlipNone);
               
                // The fourth turn brings the clone back to where it started, just before it is
                // released.
                obj.Rotate(LoadedImageID, RotateFlipType.Rotate90FlipNone);
                GdPictureHelper.CheckStatus(obj);
            }
            // Up to this point only the clone has been rotated. The caller's image is still
            // unchanged.
            obj.ReleaseGdPictureImage(LoadedImageID);
            //rotate the picture with the new value
            obj.Rotate(_documentID, MaxV.Rotation);
            GdPictureHelper.CheckStatus(obj);
            // The chosen text is also kept in the static result field, which later calls
            // overwrite.
            result = MaxV.Text;
            return result;
        }
        // recognize characters from image
        public static string OcrPic(int _PicID)
        {
            GdPicture.GdPictureImaging obj = GdPictureHelper.GetImagingObject();
            // Set license number for tesseract OCR plug-in
            obj.SetLicenseNumberOCRTesseract("YOUR-TESSERACT-OCR-LICENSE-KEY");
            GdPictureHelper.CheckStatus(obj);
            // Do OCR
            string sText = obj.OCRTesseractDoOCR(_PicID, oTesseractDictionary, _OCRdirName,"");
            // Throws if recognition left a non-OK status, so CorrectSpaces never reads
            // per-character data from a failed run.
            GdPictureHelper.CheckStatus(obj);
            if (sText == "") sText = "Keinen Text erkannt...";
            // CorrectSpaces reads this run's per-character data from the shared object, so it must
            // run before the reinit below.
            sText = CorrectSpaces(sText);

            // Dispose OCR object
            obj.OCRTesseractReinit();

            return sText;
        }

        // Fil Max-Struct with value/rotation, where most characters were found
        private static MaxValueType FindRotation(MaxValueType _MaxV, int _PicID, RotateFlipType _aktRotation)
        {
            GdPicture.GdPictureImaging obj = GdPictureHelper.GetImagingObject();
            // Throws if an earlier call left an error status, before any recognition starts.
            GdPictureHelper.CheckStatus(obj);

            string MyText = OcrPic(_PicID);
            int iCount = obj.OCRTesseractGetCharCount();
            
            // Only regex word characters count, so the spaces, dashes and dots that CorrectSpaces
            // inserts do not raise the score.
            int i =PrintableChars(MyText);
            //save text if it has more chars then the max
            if (i > _MaxV.iMax)
            {
                // The test is strictly greater, so on a tie the orientation tested earlier keeps
                // its place.
                _MaxV.iMax = i;
                _MaxV.Rotation = _aktRotation;
                _MaxV.Text = MyText;
            }

            return _MaxV;
        }
        // Correct the spaces in the string
        private static string CorrectSpaces(string text)
        {

            // Builds the text again one character at a time. At a new line, it copies the raw text
            // up to that character and indents by the left edge. Within a line, it uses the
            // reported space count. sBisher holds the raw text not yet consumed.
            GdPicture.GdPictureImaging obj = GdPictureHelper.GetImagingObject();
            float dConfidence;
            int   iz = 0, iCode = 0, oldleft = 0, iSpaces = 0, iLastLine = 0;
            string sBisher = text;
            string lsgText = "", sText = "", sBack = "";

            // The list is static, so it is cleared for each call and holds only this recognition's
            // characters afterwards.
            aOcrDetails.Clear();

            // Character indices run from 1 up to the count, and the count is read again on each
            // pass.
            for (int i = 1; i <= obj.OCRTesseractGetCharCount(); i++)
            {
                
                OcrDetail.init = 0;
                OcrDetail.CNumber = i;
                OcrDetail.CBottom = obj.OCRTesseractGetCharBottom(i);
                OcrDetail.CTop = obj.OCRTesseractGetCharTop(i);
                OcrDetail.CLeft = obj.OCRTesseractGetCharLeft(i);
                OcrDetail.CRight = obj.OCRTesseractGetCharRight(i);
                OcrDetail.CSpaces = obj.OCRTesseractGetCharSpaces(i);

                iCode = obj.OCRTesseractGetCharCode(i);
                OcrDetail.CCode = iCode;
                char cChar = (char)iCode;
                char cCharOriginal = cChar;
                OcrDetail.CChar = cChar;

                // Box height and width in pixels. The shape test below uses them.
                int iLeight = OcrDetail.CBottom - OcrDetail.CTop;
                int iWidth = OcrDetail.CRight - OcrDetail.CLeft;

                //error correcure for - and .
                if (OcrDetail.CCode > 123 && OcrDetail.CCode != 196 && OcrDetail.CCode != 200 && OcrDetail.CCode != 201 && OcrDetail.CCode != 214 && OcrDetail.CCode != 220
                            && OcrDetail.CCode != 223 && OcrDetail.CCode != 228 && OcrDetail.CCode != 246 && OcrDetail.CCode != 252)
                {  //if character not found change to - or .or space
                    // Codes above 123, except the listed ones, are replaced by shape with integer
                    // division. Height 3 and width 10 gives '-'. Height 10 and width 8 gives '.',
                    // because 14 > 8 and 6 < 8. Height 20 and width 4 gives a space, because 18 is
                    // not less than 4.
                    if (iLeight < iWidth)
                    {
                        OcrDetail.CChar = '-';
                        cCharOriginal = '-';
                        OcrDetail.CCode = 45;

                    }
                    else if ((iLeight + (iWidth / 2)) > iWidth && (iLeight - iWidth / 2) < iWidth)
                    {
                        OcrDetail.CChar = '.';
                        cCharOriginal = '.';
                        OcrDetail.CCode = 46;
                    }
                    else
                    {
                        OcrDetail.CChar = ' ';
                        cCharOriginal = ' ';
                        OcrDetail.CCode = 32;

                    }
                }


                float fCfe = obj.OCRTesseractGetCharConfidence(i);
                OcrDetail.CConfidence = fCfe;

                // iLastLine starts at 0, so the first character takes the new-line branch whenever
                // its line number is above 0.
                iCode = obj.OCRTesseractGetCharLine(i);
                OcrDetail.CLine = iCode;
                // in the line no space has changed
                if (iLastLine < iCode)
                {
                    // Trims a wide trailing gap left at the end of the previous line.
                    lsgText = Cut1Char(lsgText);
                    iLastLine = iCode;
                    // Example: sBisher "ab\nXyz" and cChar 'X' give iz 3, sText "ab\n" and a new
                    // sBisher "yz". A character that is not found sets iz to 0, so sText is empty
                    // and one character is dropped.
                    iz = sBisher.IndexOf(cChar);
                    sText = "";
                    sBack = "";
                    //correct value 
                    if (iz < 0) iz = 0;
                    sText = sBisher.Substring(0, iz);
                    //new rest
                    if (iz < sBisher.Length) sBisher = sBisher.Substring(iz + 1, sBisher.Length - (iz + 1));

                    // The indent is the left edge divided by 8, using integer division. A left
                    // edge of 45 gives 5 spaces.
                    oldleft = obj.OCRTesseractGetCharLeft(i);
                    //number of spaces
                    dConfidence = oldleft / 8;
                    for (int j = 1; j <= dConfidence; j++)
                    {
                        sBack += " ";

                    }
                    //if we have an error
                    if (cChar != cCharOriginal) lsgText += sText + sBack + cCharOriginal;
                    else lsgText += sText + sBack + cChar;
                }
                else
                        
                {
                    // Inside a line, the character is padded with its reported spaces. With more
                    // than 3 spaces, a wide trailing gap is trimmed first. Afterwards sBisher
                    // skips the spaces plus one, unless that would reach its end; for example, 2
                    // spaces skip 3 characters.
                    iSpaces = OcrDetail.CSpaces;
                    sBack = "";
                    if (iSpaces>3) lsgText = Cut1Char(lsgText);

                    if (iSpaces > 0)
                    {
                        for (int j = 1; j <= iSpaces; j++)
                        {
                            sBack += " ";
                        }
                    }

                    // cCharOriginal differs from cChar only after the shape replacement, so in
                    // both cases the replaced character is the one appended.
                    if (cChar != cCharOriginal) lsgText += sBack + cCharOriginal;
                    else lsgText += sBack + cChar;
                    //calculate the lost counter
                    iSpaces++;
                       
                    //correct value 
                    if (iSpaces > 0 & iSpaces < sBisher.Length)
                            sBisher = sBisher.Substring(iSpaces, sBisher.Length - iSpaces);                        

                }

                aOcrDetails.Add(OcrDetail);
 
            }
            // Trims a wide gap left at the very end of the text.
            lsgText = Cut1Char(lsgText);

            text = lsgText;

            return text;
        }
        //get how much chars text contains
        private static int PrintableChars(string text)
        {

            // \w matches letters, digits and underscore.
            System.Text.RegularExpressions.Regex rgx = new System.Text.RegularExpressions.Regex(@"\w");
            return rgx.Matches(text).Count;
        }
        //remove space wider then 4 chars
        private static string Cut1Char(string text)
        {
             
                    // Each check looks at the last few characters and removes them when the window
                    // starts with a run of spaces. Example: "abc   x" becomes "abc", so the final
                    // character goes as well.
                    if ((text.Length > 4) && (text.Substring(text.Length - 4, 3) == @"   "))
                    {
                        text = text.Substring(0, text.Length - 4);
                    }
                    if ((text.Length > 6) && (text.Substring(text.Length - 6, 4) == @"    "))
                    {       
                        text = text.Substring(0, text.Length - 6);
                    }
                    if ((text.Length > 8) && (text.Substring(text.Length - 8, 5) == @"     "))
                    {       
                        text = text.Substring(0, text.Length - 8);
                    }
               
            return text;
        }
        // try to get the _OCRdirName code
        private static string GetWorkdirectory()
        {

            
            FileInfo fi = new FileInfo(GdPictureHelper.sDllLocation);
            // The dictionary folder is the Dictionary subfolder next to the GdPicture assembly.
            string _assemblyDir = fi.DirectoryName + @"\Dictionary";
            GdPicture.GdPictureImaging obj = GdPictureHelper.GetImagingObject();
            // Loading check.jpg from that folder makes CheckStatus throw if the folder or the file
            // cannot be read.
            obj.CreateGdPictureImageFromFile(_assemblyDir + @"\check.jpg");
            GdPictureHelper.CheckStatus(obj);
            return _assemblyDir;
        }
        // image filter
        private static void ApplyImageFilters(int _PicID)
        {
            GdPicture.GdPictureImaging obj = GdPictureHelper.GetImagingObject();
        }
      
    }
  
}

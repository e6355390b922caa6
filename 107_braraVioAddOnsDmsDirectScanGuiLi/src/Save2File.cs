/*
 * Writes a GdPicture image to a file whose format is chosen by the file's extension. Save copies
 * its arguments into fields and starts a background STA thread that runs SaveExtern. SaveExtern
 * writes JPEG, PNG, single or multipage TIFF, or PDF (optionally with OCR text), then raises
 * OnSavingEnded on that worker thread. Any failure is thrown as an ApplicationException and shown
 * in a message box by the thread's handler. For OCR, GetWorkdirectory finds a dictionary folder
 * that holds check.jpg, asks the user to pick one when it is missing, and stores the chosen folder
 * in the user settings.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using System.Reflection;
using GdPicture;
using System.Diagnostics;

namespace braraVio.AddOns.Dms.DirectScan.GuiLibrary
{
    //Datei speichern
    class Save2File
    {
        #region Grundvariablen
        /// <summary>
        /// Starts as the shared default settings instance, but Save replaces it with the instance
        /// passed in. GetWorkdirectory reloads and saves settings through this field.
        /// </summary>
        private Properties.Settings _pS = Properties.Settings.Default;

        /// <summary>
        /// One dialog is reused across searches. GetWorkdirectory puts its InitialDirectory back
        /// after each search.
        /// </summary>
        private FileDialog fd = new OpenFileDialog();

        private const string _tif = "TIFF";
        private const string _jpg = "JPG";
        private const string _png = "PNG";
        private const string _pdf = "Bild-PDF";
        private const string _pdfa = "Bild-PDF/A";
        private const string _pdft = "Text+Bild-PDF";
        private const string _pdfta = "Text+Bild-PDF/A";
        private const string _non = " ";

        #endregion
        #region Delegates & Events
        /// <summary>
        /// The argument is the status message built in SaveExtern, not a bare file name, for
        /// example "Datei erfolgreich C:\scan.pdf gespeichert."
        /// </summary>
        public delegate void SavingEnded(string FileName);
        /// <summary>
        /// Raised on the worker thread, and only after a successful save.
        /// </summary>
        public event SavingEnded OnSavingEnded;

        #endregion
        #region Properties

        /// <summary>
        /// GdPicture image handle; it must be greater than 0 or SaveExtern throws. For a
        /// single-page PDF, SaveExtern overwrites it with the handle of the multipage copy it
        /// creates.
        /// </summary>
        private int imageId = 0;
        private string _FileName = "";
        private string _dictPath = "";
        private bool _PdfText = false;
        private bool _PdfA = false;

        private string _pdfTitle;
        private string _pdfAuthor;
        private string _pdfTheme;
        private string _pdfKeyWords;
        private string _pdfCreator;
        private string _FontName;

        /// <summary>
        /// While false, the dictionary is looked for beside the executing assembly. It becomes true
        /// once the user has picked a folder.
        /// </summary>
        private bool _ocrDirChanged = false;

        private GdPictureImaging _GDPI;

        private TiffCompression _tiffCompression;
        /// <summary>
        /// Used only for the JPEG case.
        /// </summary>
        private int _Quality;

        #endregion
        #region Methoden
        /// <summary>
        /// Initialisierung der Speicheraktivität
        /// </summary>
        public void Save(GdPictureImaging _gdpictureImaging, int ImageID, string FileName , string dictpath , bool PDFTEXT, bool PDFA , Properties.Settings PS,
                         string pdfTitle , string pdfAuthor , string pdfTheme , string pdfKeyWords , string pdfCreator , string FontName,
                         bool ocrDirChanged,TiffCompression ptiffCompression,int pQuality)
        {
            // All parameters are copied into fields because SaveExtern runs later on a worker
            // thread. A second Save on the same instance before the first finishes overwrites
            // these values.
            _GDPI = _gdpictureImaging;
            this.imageId = ImageID;
            this._FileName = FileName;
            this._dictPath = dictpath;
            this._PdfText = PDFTEXT;
            this._PdfA = PDFA;
            this._pS = PS;
            _pdfTitle = pdfTitle;
            _pdfAuthor = pdfAuthor;
            _pdfTheme = pdfTheme;
            _pdfKeyWords = pdfKeyWords;
            _pdfCreator = pdfCreator;
            _FontName = FontName;
            _ocrDirChanged = ocrDirChanged;
            _tiffCompression = ptiffCompression;
            _Quality = pQuality;
            //Threaded callback ausführen
            Thread t = new Thread(delegate()
            {
                try
                {
                    SaveExtern(null);
                }
                catch (Exception ex)
                {
                    // Reports every exception from SaveExtern, and OnSavingEnded is not raised in
                    // that case.
                    MessageBox.Show(ex.Message, "braraVio DirektScan", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            });
            // STA is required because GetWorkdirectory may open a Windows Forms file dialog on
            // this thread. As a background thread, it does not keep the process alive when the
            // application exits.
            t.SetApartmentState(ApartmentState.STA);
            t.IsBackground = true;
            t.Start();
        }

        /// <summary>
        /// Bild im Format der Dateiendung speichern
        /// </summary>
        /// <param name="state"></param>
        private void SaveExtern(object state)
        {
            string FileName = this._FileName;
            string msg = "";
            string dictpath = this._dictPath;

            GdPictureStatus gdpIstat = GdPictureStatus.OK;
            var pS = this._pS;

            // Extension includes the dot and is upper-cased, so "scan.Tif" gives ".TIF". A name
            // without an extension gives "" and reaches the default case.
            System.IO.FileInfo fi = new FileInfo(FileName);
            string Filext = fi.Extension.ToUpper();
            int _imageid = 0;

            _imageid = imageId;

            // An id of 0 means no image was passed, and control goes to the exception at the end.
            if (imageId > 0)
            {
                
                switch (Filext)
                {

                    case ".JPG":
                        _GDPI.SaveAsJPEG(imageId, FileName,_Quality);
                        // Status comes from GetStat after the call, whereas the TIFF branches use
                        // the status the save call returns.
                        gdpIstat = _GDPI.GetStat();
                        break;

                    case ".PNG":
                        _GDPI.SaveAsPNG(imageId, FileName);
                        gdpIstat = _GDPI.GetStat();
                        break;

                    case ".TIFF":
                    case ".TIF":
                        Debug.Print("TIFF Datei speichern.");
                        // A multipage TIFF that is not editable is skipped and reported as an
                        // error, since no file was written.
                        if (_GDPI.TiffGetPageCount(imageId) > 1)
                        {
                            //save tiff multipage
                            if (_GDPI.TiffIsEditableMultiPage(imageId)) {
                                gdpIstat = _GDPI.TiffSaveMultiPageToFile(imageId, FileName , _tiffCompression);
                            } else
                            {
                                Debug.Print("TIFF ist nicht editierbar!.");
                                gdpIstat = GdPictureStatus.GenericError;
                            }
                        }
                        else
                        {
                            gdpIstat = _GDPI.SaveAsTIFF(imageId, FileName , _tiffCompression);
                        }
                        break;

                    case ".PDF":
                        // Chooses between a PDF with an OCR text layer and an image-only PDF.
                        if (_PdfText)
                        {
                            #region OCR Text
                            // Replaces the path copied from the field. This may show dialogs, and
                            // it throws if the user cancels the search.
                            dictpath = GetWorkdirectory();

                            //save pdf
                            Debug.Print("PdfDatei mit OCR Erkennung speichern.");
                            if (_GDPI.TiffIsMultiPage(imageId)) {
                                //was multipage
                                _GDPI.PdfOCRCreateFromMultipageTIFF(imageId, TesseractDictionary.TesseractDictionaryEnglish, dictpath, "", FileName , _PdfA, _pdfTitle, _pdfAuthor, _pdfTheme, _pdfKeyWords, _pdfCreator);
                                gdpIstat = _GDPI.GetStat();
                            }
                            else
                            {
                                //was single page
                                Debug.Print("Vor dem Speichern des PDF internes Format auf Multipage umgestellt.");
                                // The PDF routines take a multipage TIFF handle, so the single
                                // image is first wrapped in one. The field keeps the new handle
                                // after the save.
                                imageId = _GDPI.TiffCreateMultiPageFromGdPictureImage(imageId);
                                _GDPI.PdfOCRCreateFromMultipageTIFF(imageId, TesseractDictionary.TesseractDictionaryEnglish, dictpath, "", FileName , _PdfA, _pdfTitle, _pdfAuthor, _pdfTheme, _pdfKeyWords, _pdfCreator);
                                gdpIstat = _GDPI.GetStat();
                            }
                            #endregion
                        }
                        else
                        {
                            #region ohne OCR Text
                            //save pdf
                            Debug.Print("PdfDatei ohne OCR Erkennung speichern.");
                            if (_GDPI.TiffIsMultiPage(imageId))
                            {
                                //was multipage
                                gdpIstat = _GDPI.PdfCreateFromMultipageTIFF(imageId, FileName, _PdfA, _pdfTitle, _pdfAuthor, _pdfTheme, _pdfKeyWords, _pdfCreator);

                            }
                            else
                            {
                                //was singlepage
                                Debug.Print("Vor dem Speichern des PDF internes Format auf Multipage umgestellt.");
                                // The same conversion as in the OCR branch, for the PDF without
                                // text.
                                imageId = _GDPI.TiffCreateMultiPageFromGdPictureImage(imageId);
                                gdpIstat = _GDPI.PdfCreateFromMultipageTIFF(imageId, FileName, _PdfA, _pdfTitle, _pdfAuthor, _pdfTheme, _pdfKeyWords, _pdfCreator);

                            }
                            #endregion
                        }
                        break;

                    default:
                        // The exception leaves this method and is reported by the handler set up
                        // in Save.
                        throw new ApplicationException("Das Format " + Filext + " wird zum Speichern nicht unterstützt.");
                }

                //Nachricht vorbereiten
                msg = "Datei {0} {1} gespeichert.";
                // The template receives "erfolgreich" or "nicht erfolgreich" first and the file
                // name second, for example "Datei nicht erfolgreich C:\a.tif gespeichert."
                if (gdpIstat == GdPictureStatus.OK)
                {
                    msg = string.Format(msg, "erfolgreich", FileName);
                }
                else
                {
                    msg = string.Format(msg,"nicht erfolgreich", FileName);
                    // Only this exception's message is carried into the one thrown below, so the
                    // caller sees "Ausnahmefehler:" plus the message, a newline and the status
                    // name, such as GenericError.
                    ApplicationException e = new ApplicationException(msg + "\n" + gdpIstat.ToString());
                    e.Data.Add("GdPictureStatus", gdpIstat);
                    throw new ApplicationException("Ausnahmefehler:" + e.Message.ToString());
                }

            }
            else
            {
                throw new ApplicationException("Speicherübertragungsfehler: BildNummer = 0!");
            }

            //Event callback ausführen
            if (this.OnSavingEnded != null)
            {
                this.OnSavingEnded(msg);
            }
        }

        /// <summary>
        /// ermittelt das Arbeitsverzeichnis
        /// </summary>
        /// <returns>string</returns>

        private string GetWorkdirectory()
        {
            string Exec = System.Reflection.Assembly.GetExecutingAssembly().Location;
            string dictpath = "";

            System.IO.FileInfo fi;
            //prüfen überhaupt verändert wurde
            if (!_ocrDirChanged)
            {
                fi = new FileInfo(@Exec);
                // Default dictionary path: the assembly's folder plus "\Dictionary", for example
                // C:\App\lib.dll gives C:\App\Dictionary.
                dictpath = fi.DirectoryName + @"\Dictionary";
            }
            else
            {
                // Uses the path given to Save or the one found by an earlier search on this
                // instance.
                dictpath = _dictPath;
            }

            string CheckFile = dictpath + @"\check.jpg";

            // Saved here and restored after the search, so the search does not change the dialog's
            // starting folder.
            string savepath = this.fd.InitialDirectory;

            // Reload re-reads the stored settings and discards unsaved in-memory changes before
            // OCRDirectory is written below.
            _pS.Reload();

            // The loop repeats until check.jpg exists in dictpath. If the dialog is cancelled,
            // the search ends with an exception.
            while (!File.Exists(dictpath + @"\check.jpg"))
            {
                MessageBox.Show("Suchen Sie im folgenden Dateidialogfenster.\n" +
                                "die Datei 'check.jpg' im Verzeichnis 'Dictionary'\n" +
                                "damit der Texterkennungsprozess ordnungsgemäß gestartet werden kann!", "braraVio DirektScan",
                                MessageBoxButtons.OK, MessageBoxIcon.Stop);

                fd.Filter = "Prüfdatei (check.jpg)|*.JPG";
                fd.FileName = "check.jpg";
                if (fd.ShowDialog() != DialogResult.OK)
                {
                    throw new ApplicationException("Die Suche nach der Datei 'check.jpg' wurde abgebrochen.");
                }
                CheckFile = fd.FileName;

                fi = new FileInfo(CheckFile);

                // The folder of the chosen file becomes the candidate. If the chosen file is not
                // named check.jpg, the loop test fails again and the prompt repeats.
                dictpath = fi.DirectoryName;

                //vermerken, daß neuer Pfad vom Nutzer gesetzt wurde
                _ocrDirChanged = true;
                _dictPath = dictpath;

                // Persisting the folder lets later sessions use it, since OCRDirectory is a
                // user-scoped setting.
                _pS.OCRDirectory = dictpath;
                _pS.Save();
            }

            fd.InitialDirectory = savepath;

            // Returns a folder that contains check.jpg, because the loop only ends when that file
            // exists.
            return dictpath;
        }
        #endregion
    }
}

/*
 * Runs the scanning control's startup, its menu and toolbar handlers, and the page thumbnails for
 * one multi-page image held by the GdPicture imaging object under the id in _documentID. The
 * constructor fills the format combo box and restores the check states of menus and buttons from
 * the stored settings. The Load handler then licenses the imaging object, extends the process
 * Path, starts TWAIN logging and makes sure the export folder exists. Click handlers pass work on
 * to the scan, open, save-as and database-save routines, and the option toggles shown here save
 * their new state at once. Deleting, deskewing and rotating pages rebuild the thumbnail list; the
 * selection in that list, stored in _bildNr, decides which page the viewer shows, and
 * InitScanConfig turns the checked menu options into TWAIN settings.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using System.Drawing;

using GdPicture;
using braraVio.AddOns.Dms.DirectScan.GuiLibrary.Properties;

using System.Collections.Generic;

namespace braraVio.AddOns.Dms.DirectScan.GuiLibrary
{
    /// <summary>
    /// Dokument aus Scanner holen und ablegen.
    /// </summary>
    public partial class ScanUserControl : System.Windows.Forms.UserControl
    {
        #region globales

        /// <summary>
        /// The click handlers read _LicPdfA and _LicPdfS. While one of them is false, a click on
        /// the matching PDF/A or text option always leaves that option unchecked, so without the
        /// licence the option can only be switched off.
        /// </summary>
        public bool _LicOSDDS = false;
        public bool _LicPdf = true;
        public bool _LicPdfS = false;
        public bool _LicPdfA = false;

        /// <summary>
        /// ToClose wird beim Beenden auf true gesetzt und dient dazu anzuzeigen dass die Twainschnittstelle sauber geschlossen wurde.
        /// </summary>
        public bool _ToClose = false;

        /// <summary>
        /// _FileName ist der Vorschlagsname für einen zu speichernden Scan.
        /// </summary>
        public string _fileName = "orgDMSTmp" + System.DateTime.Now.ToString("yyMMddhhmmss") + ".TIFF";

        /// <summary>
        /// 0= doppelte Aufrufe verhindern wird auf 1 gesetzt schon in ablage, 1 = intern, 2 =DMS
        /// </summary>
        public int _saveLocation = 0;

        /// <summary>
        /// Vorgabewert für Jpeg Kompression beim Speichern.
        /// </summary>
        public int _Quality = 70;

        /// <summary>
        /// Standardvorgabe für die Kompression eines TIFF...
        /// </summary>
        public TiffCompression _tiffCompression = TiffCompression.TiffCompressionNONE;

        /// <summary>
        /// Vorgabe für PDF Kompression, entspricht dem Gdpicture Code +1
        /// </summary>
        public int _PDFCompression = 3;
        private int _PdfCompression = 3;

        /// <summary>
        /// The thumbnail background colour is passed to CreateThumbnailHQ. The border and text
        /// colours mark the selected page item against the others in listView1_SelectedIndexChanged
        /// and gdViewer1_PageChanged.
        /// </summary>
        private System.Drawing.Color backroundcolor = System.Drawing.Color.LightGray;
        private System.Drawing.Color unselectedbrcolor = System.Drawing.Color.White;
        private System.Drawing.Color selectedbrcolor = System.Drawing.Color.Blue;
        private System.Drawing.Color unselectedtxtcolor = System.Drawing.Color.Black;
        private System.Drawing.Color selectedtxtcolor = System.Drawing.Color.White;

        /// <summary>
        /// One settings instance is shared by the handlers. The option handlers shown here write
        /// their field and call Save right away, so a choice persists between runs without an
        /// explicit save step.
        /// </summary>
        private Settings pS = Settings.Default;

        private FileDialog fd = new OpenFileDialog();

        /// <summary>
        /// This object owns every image loaded by the control. Form1_Load replaces it with a new
        /// instance before setting the licence numbers.
        /// </summary>
        private GdPictureImaging _gdpictureImaging = new GdPictureImaging();

        private string directory = System.IO.Path.GetTempPath();

        /// <summary>
        /// Form1_Load creates this folder, together with any missing parent folders, if it does not
        /// exist.
        /// </summary>
        private string _exportFolder = "c:\\temp\\import";
        private string _dictpath = ".\\Dictionary";
        /// <summary>
        /// Pfad der dll/exe, wird verwendet um einige Initialisierungen ablaufen zu lassen.
        /// </summary>
        private string _assemblyDir = new System.IO.FileInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).DirectoryName.ToString();


        private string _pdfTitle = "Scanergebnis";
        private string _pdfAuthor = "braraVio DMS DirektScan";
        private string _pdfTheme = "braraVio DMS";
        private string _pdfKeyWords = "braraVio, DMS, DirektScan, DokumentScan, Dokument, Scan";
        private string _pdfCreator = "braraVio DMS DirektScan";

        private string _FontName = "Arial";

        /// <summary>
        /// This is the id of the loaded image in _gdpictureImaging, and 0 means no document. The
        /// delete, deskew and single-thumbnail methods check it before acting. CloseCurrentDocument
        /// releases the image and sets the id back to 0.
        /// </summary>
        private int _documentID = 0;
        /// <summary>
        /// This is the 1-based page number selected in the thumbnail list.
        /// listView1_SelectedIndexChanged updates it. DisplayThumbnails resets it to 1 when it
        /// falls outside the rebuilt list.
        /// </summary>
        private int _bildNr = 1;

        private int _idxTif = 0;
        private int _idxJpg = 0;
        private int _idxPng = 0;
        private int _idxPdf = 0;
        private int _idxPdfa = 0;
        private int _idxPdft = 0;
        private int _idxPdfta = 0;
        private bool _ocrDirChanged = false;

        /// <summary>
        /// GetTempFileName creates an empty temp file and returns its name. Appending ".log" gives
        /// a second name next to it, which Form1_Load passes to TwainLogStart.
        /// </summary>
        private string _logfilename = System.IO.Path.GetTempFileName()+".log";

        private StartThread startThread = new StartThread();


        #endregion

        #region Events
        // Event SaveDocumentToDatabase
        private EventHandler<SaveDocumentToDatabaseEventArgs> SaveDocumentToDatabaseEvent;
        /// <summary>
        /// The explicit accessors only add handlers to and remove them from the private delegate
        /// field, so the control can invoke that field directly and test it for null.
        /// </summary>
        public event EventHandler<SaveDocumentToDatabaseEventArgs> SaveDocumentToDatabase
        {
            add { SaveDocumentToDatabaseEvent += value; }
            remove { SaveDocumentToDatabaseEvent -= value; }
        }

        // Event Close
        private EventHandler<EventArgs> _Close;
        /// <summary>
        /// Close is raised by miBeenden_Click and by the catch block in Form1_Load. Both check for
        /// null first, so raising it with no subscriber does nothing.
        /// </summary>
        public event EventHandler<EventArgs> Close
        {
            add { _Close += value; }
            remove { _Close -= value; }
        }

        #endregion Events


        /// <summary>
        /// The combo box is filled in a fixed order (_pdf, _pdfa, _pdft, _pdfta, _tif, _jpg, _png),
        /// so the stored index Typix maps to the same format on every run.
        /// </summary>
        public ScanUserControl()
        {
            // Erforderlich für die Windows Form-Designerunterstützung
            InitializeComponent();

            cboTyp.Items.Clear();
            cboTyp.Items.Add(_pdf);
            cboTyp.Items.Add(_pdfa);
            cboTyp.Items.Add(_pdft);
            cboTyp.Items.Add(_pdfta);
            cboTyp.Items.Add(_tif);
            cboTyp.Items.Add(_jpg);
            cboTyp.Items.Add(_png);
            // Reload re-reads the stored values before they are copied into the check states of
            // the menu items and toolbar buttons. The menu item and its button are set from the
            // same setting, so the two start out equal.
            pS.Reload();
            // Typix must be between -1 and 6 for these seven items; SelectedIndex throws for any
            // other value.
            cboTyp.SelectedIndex = pS.Typix;
            miText.Checked = pS.Text;
            btnText.Checked = pS.Text;
            miPDFA.Checked = pS.PDFA;
            btnPDFA.Checked = pS.PDFA;
            _miShowPreScanWindowStrip.Checked = pS.Dialog;
            miBeidseitigScannenToolStrip.Checked = pS.Zweiseitig;
            miMehrSeitenScantoolStrip.Checked = pS.EineSeite;
            miMehrereScannsInEinDokumentToolStrip.Checked = pS.MultiScan;
            miScanSwToolStrip.Checked = pS.SW;
            miScanGrauToolStrip.Checked = pS.Grau;
            miScanFarbig2ToolStrip.Checked = pS.Farbe;
            miBildUm90GradDrehenToolStrip.Checked = pS.Dreh90;
            miBildUm180GradDrehenToolStrip.Checked = pS.Dreh180;
            miAutomatischDenKontrastAnpassenToolStrip.Checked = pS.Kontrast;
            miAutomatischeAnpassungDerGroesseToolStrip.Checked = pS.Autoformat;
            mi_UseEzTwainScan.Checked = pS.UseEzTwain;
            miEinzugJa.Checked = pS.EinzugJa;
            _this = this;


            // Rotation in the viewer regenerates the current thumbnail. A page change in the
            // viewer moves the list selection, and a selection change in the list moves the viewer
            // page, so the two views stay in step.
            gdViewer1.Rotation += new GdViewer.RotationEventHandler(gdViewer1_Rotation);
            gdViewer1.PageChanged += new GdViewer.PageChangedEventHandler(gdViewer1_PageChanged);
            listView1.SelectedIndexChanged += new System.EventHandler(listView1_SelectedIndexChanged);
            interpretPicureCompValues(70);
            SetTiffCompressionMI2Leer2(1);
            SetPDFCompression(99);
        }



        /// <summary>
        ///  die Form wird gerade geladen (durch den Constructor)
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Form1_Load(object sender, EventArgs e)
        {
            // Viewer captions and disabled page buttons are set up outside the try block, so they
            // apply even if licensing or TWAIN setup fails below.
            changeGdViewer1Settings();
            setIconsInvisible();
            this.BringToFront();

            SetFormatItemVisible();

            // Any exception from licensing, the Path change, TWAIN logging or folder creation is
            // shown in a message box and then raises Close, so the host can remove the control.
            try
            {
                _gdpictureImaging = new GdPictureImaging();

                _gdpictureImaging.SetLicenseNumber(GdPictureLicenseNumber);
                // The OCR licence number is set only when GdPictureOcrLicensed is true.
                if (GdPictureOcrLicensed) _gdpictureImaging.SetLicenseNumberOCRTesseract(GdPictureOcrLicenseNumber);

                // diese Umgebungsvariable muss stimmen, da in den GemDll's eine DLL geöffnet wird die von dieser variable abhängig ist!
                string path = System.Environment.GetEnvironmentVariable("Path");
                // IndexOf is a plain substring test, so the assembly folder is appended only once.
                // For example, Path "C:\Windows" and folder "D:\App" become "C:\Windows;D:\App".
                // SetEnvironmentVariable without a target changes only this process. If Path is
                // unset, path is null, IndexOf throws and the catch block reports it.
                if (path.IndexOf(_assemblyDir) == -1)
                {
                    System.Environment.SetEnvironmentVariable("Path",
                        path + ";" + _assemblyDir);
                }
                string aktpath = System.Environment.GetEnvironmentVariable("Path");
                System.Diagnostics.Debug.Print( "SetEnvironmentVariable(Path) mit:"+ _assemblyDir+" ausgeführt. Gesamt aktuell= "+ aktpath);

                // TWAIN logging starts before CheckTwainState queries the TWAIN state, so that
                // query is written into the log file.
                _gdpictureImaging.TwainLogStart(_logfilename);

                CheckTwainState();

                if (!System.IO.Directory.Exists(_exportFolder))
                    System.IO.Directory.CreateDirectory(_exportFolder);

            }
            catch (Exception ex)
            {
                MessageBox.Show("Das Programm konnte nicht gestartet werden.\n" +
                    ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Error);

                if (this._Close != null)
                    this._Close(this, EventArgs.Empty);
            }
        }



        /// <summary>
        /// Änderungen an den Einstellungen
        /// </summary>
        private void changeGdViewer1Settings()
        {
            // deutsche Begriffe für die Viewerkomponente laden

            gdViewer1.SetItemMenuCaption(1, "Seitenzugriff");

            // The numbers are the viewer's context-menu item ids. Each call replaces the default
            // caption of one item with a German text.
            gdViewer1.SetItemMenuCaption(2, "Gehe zur ersten Seite");
            gdViewer1.SetItemMenuCaption(3, "Gehe zur vorangehenden Seite");
            gdViewer1.SetItemMenuCaption(4, "Gehe zur nachfolgenden Seite");
            gdViewer1.SetItemMenuCaption(5, "Gehe zur letzten Seite");
            gdViewer1.SetItemMenuCaption(6, "Gif Abspielen");
            gdViewer1.SetItemMenuCaption(7, "Stoppe Gif Abspielen");

            gdViewer1.SetItemMenuCaption(8, "Drehung/Spiegeln");
            gdViewer1.SetItemMenuCaption(9, "Drehung 90°");
            gdViewer1.SetItemMenuCaption(10, "Drehung 180°");
            gdViewer1.SetItemMenuCaption(11, "Drehung 270°");

            gdViewer1.SetItemMenuCaption(12, "Spiegeln um die X-Achse");
            gdViewer1.SetItemMenuCaption(13, "Drehung 90° und Spiegeln");
            gdViewer1.SetItemMenuCaption(14, "Drehung 180° und Spiegeln");
            gdViewer1.SetItemMenuCaption(15, "Drehung 270° und Spiegeln");

            gdViewer1.SetItemMenuCaption(16, "Laufbalken ein");
            gdViewer1.SetItemMenuCaption(17, "Kopieren in die Zwischenablage");

            gdViewer1.SetItemMenuCaption(18, "Zoomen");
            gdViewer1.SetItemMenuCaption(19, "Hineinzoomen");
            gdViewer1.SetItemMenuCaption(20, "Herauszoomen");
            gdViewer1.SetItemMenuCaption(21, "Zoomfaktor 100%");
            gdViewer1.SetItemMenuCaption(22, "Zoom auf Auswahlgröße");
            gdViewer1.SetItemMenuCaption(23, "Passe Bild an Bildschirm an (Höhe oder Breite)");
            gdViewer1.SetItemMenuCaption(24, "Passe Bild an Bildschirm an (Höhe+Breite)");
            gdViewer1.SetItemMenuCaption(25, "Passe Bild an Bildschirm an (nur Breite)");
            gdViewer1.SetItemMenuCaption(26, "Passe Bild an Bildschirm an (nur Höhe)");

            gdViewer1.SetItemMenuCaption(27, "Mausklick links");

            gdViewer1.SetItemMenuCaption(28, "keine Aktion");
            gdViewer1.SetItemMenuCaption(29, "Hand Werkzeug");
            gdViewer1.SetItemMenuCaption(30, "Bereich-Markierungswerkzeug");
            gdViewer1.SetItemMenuCaption(31, "Bereich-Zoom-Werkzeug");

            gdViewer1.SetItemMenuCaption(32, "Anzeigequalität");
            gdViewer1.SetItemMenuCaption(33, "Automatik");
            gdViewer1.SetItemMenuCaption(34, "Glättung keine");
            gdViewer1.SetItemMenuCaption(35, "Glättung linear");
            gdViewer1.SetItemMenuCaption(36, "Glättung räumlich");
            gdViewer1.SetItemMenuCaption(37, "Glättung linear HighQuality");
            gdViewer1.SetItemMenuCaption(38, "Glättung räumlich HighQuality");
            // Items 6 and 7, the GIF play and stop entries captioned above, are removed from the
            // menu after their captions are set.
            gdViewer1.RemoveItemMenu(6);
            gdViewer1.RemoveItemMenu(7);
        }


        #region tooltips Aktionen


        /// <summary>
        /// Scanquelle auswählen
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void miScanquelleToolStrip1_Click(object sender, System.EventArgs e)
        {
            this.GetScanSource();
        }

        private void miOeffnenToolStrip_Click(object sender, System.EventArgs e)
        {
            OpenFile();
        }

        private void miScannenToolStrip_Click(object sender, System.EventArgs e)
        {
            this.GetScan();
        }

        private void miSpeichernUnterToolStrip_Click(object sender, System.EventArgs e)
        {
            SaveAs();
        }

        /// <summary>
        ///Savepoint Speichern in der Datenbank ohne Abfrage
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void miAblage_Click(object sender, System.EventArgs e)
        {
            // Location 0 goes to Save2Database, and _saveLocation is set back to 0 afterwards. The
            // intern and extern handlers pass 1 and 2 and leave _saveLocation at that value.
            Save2Database(_fileName, 0);
            _saveLocation = 0;
        }

        private void btnAblageSplit_ButtonClick(object sender, EventArgs e)
        {
            Save2Database(_fileName, 0);
            _saveLocation = 0;
        }

        /// <summary>
        /// Speichern Toolstrip Button gleiche Funktion wie Savepoint
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void miSave1ToolStrip_Click(object sender, System.EventArgs e)
        {
            Save2Database(_fileName, 0);
            _saveLocation = 0;
        }

        /// <summary>
        /// Speichern intern
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void internToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Internal storage passes location 1 and keeps 1 in _saveLocation after the call.
            Save2Database(_fileName, 1);
            _saveLocation = 1;
        }

        /// <summary>
        /// Speichern extern
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void externToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // External storage passes location 2 and keeps 2 in _saveLocation after the call.
            Save2Database(_fileName, 2);
            _saveLocation = 2;
        }

        private void miGetDirToolStrip_Click(object sender, System.EventArgs e)
        {
            this.GetDirectory();
        }

        private void miDateiSpeichernUnterToolStrip_Click(object sender, System.EventArgs e)
        {
            SaveAs();
        }

        private void miGetDirectoryStrip_Click(object sender, System.EventArgs e)
        {
            GetDirectory();
        }


        private void miSaveToolStrip_Click(object sender, System.EventArgs e)
        {

        }

        private void miAblageToolStrip_Click(object sender, System.EventArgs e)
        {

        }


        /// <summary>
        /// Speichern unter
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void miSaveAsToolStrip_Click(object sender, System.EventArgs e)
        {
            SaveAs();
        }

        /// <summary>
        /// Infodialog
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void miInfo_Click(object sender, System.EventArgs e)
        {
            // Each click opens a new AboutBox without a modal wait, so several can be open at the
            // same time.
            AboutBox b = new AboutBox();
            b.Show();
        }
        /// <summary>
        /// Scanquelle aufrufen
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void miScanQuelleToolStrip_Click(object sender, System.EventArgs e)
        {
            GetScanSource();
        }
        #endregion

        #region Menuaktionen

        /// <summary>
        /// PDF/A flag
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void miPDFA_Click(object sender, System.EventArgs e)
        {
            // The option is cleared when it was on or when PDF/A is not licensed. Otherwise it is
            // turned on. The menu item and toolbar button are kept equal, and the result is saved
            // to the settings.
            if (miPDFA.Checked || !_LicPdfA)
            {
                miPDFA.Checked = false;
                btnPDFA.Checked = false;
            }
            else
            {
                miPDFA.Checked = true;
                btnPDFA.Checked = true;
            }
            pS.PDFA = miPDFA.Checked;
            pS.Save();
        }

        /// <summary>
        /// Textflag setzen.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void miText_Click(object sender, System.EventArgs e)
        {
            // This follows the same rule as the PDF/A toggle but uses the text licence flag. The
            // result goes to both the menu item and the toolbar button and is stored in the
            // settings.
            if (miText.Checked || !_LicPdfS)
            {
                miText.Checked = false;
                btnText.Checked = false;
            }
            else
            {
                miText.Checked = true;
                btnText.Checked = true;
            }
            pS.Text = miText.Checked;
            pS.Save();
        }

        private void miBeenden_Click(object sender, System.EventArgs e)
        {
            // The original click arguments are passed on to the Close subscribers.
            if (this._Close != null)
                this._Close(this, e);

        }

        /// <summary>
        /// Selktierte Seite aus dem Dokument entfr.en wenn nur noch eine gültige Seite
        /// vorhanden wird dauch gleich das Dok. geschlossen.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void miDelActPage_Click(object sender, System.EventArgs e)
        {
            // This acts only on a loaded document. It deletes the viewer's current page, then
            // either rebuilds the thumbnails or closes the document when no page is left.
            if (_documentID > 0)
            {
                // TiffGetCurrentPage returns a 1-based page number, the same numbering
                // TiffDeletePage expects.
                int nrActPage = _gdpictureImaging.TiffGetCurrentPage(_documentID);

                _gdpictureImaging.TiffDeletePage(_documentID, nrActPage);
                statustext.Text = "Seite " + nrActPage.ToString() + " entfernt.";
                if (_gdpictureImaging.TiffGetPageCount(_documentID) > 0)
                {
                    DisplayThumbnails(_documentID);
                    // List index nrActPage - 2 is the page before the deleted one. Deleting page 3
                    // selects index 1, which is page 2. After deleting page 1, the selection made
                    // by DisplayThumbnails stays.
                    if (nrActPage > 1)
                    {
                        listView1.Items[nrActPage - 2].Selected = true;
                    }
                }
                else
                {
                    // With no page left, the buttons are disabled and the image is released, so
                    // _documentID becomes 0.
                    setIconsInvisible();
                    CloseCurrentDocument();
                    statustext.Text = "Die letzte Seite wurde entfernt und das Dokument geschlossen.";
                }
            }
            else
            {
                statustext.Text = "Ohne Dokument kann keine Seite entfernt werden.";
            }
            // This re-enables the button that btnDelActPage_Click disables before calling this
            // handler.
            btnDelActPage.Enabled = true;
        }

        /// <summary>
        /// Dokument gerade drehen.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnAutodrew_Click(object sender, System.EventArgs e)
        {
            // The current page is read before AutoDeskew, so the same page can be selected again
            // after the thumbnail list is rebuilt.
            if (_documentID != 0)
            {
                int _aktPage = _gdpictureImaging.TiffGetCurrentPage(_documentID);
                _gdpictureImaging.AutoDeskew(_documentID);
                Debug.Print("Zustand:" + _gdpictureImaging.TiffIsMultiPage(_documentID).ToString());
                statustext.Text = "Geradedrehen ausgeführt";
                this.DisplayThumbnails(_documentID);
                // Math.Max keeps the index at 0 or above. A page value of 0 or 1 selects item 0,
                // and page 4 selects item 3.
                listView1.Items[Math.Max(_aktPage, 1) - 1].Selected = true;
            }
            else
            {
                statustext.Text = "Ohne Dokument ist drehen nicht sinnvoll.";
            }
        }

        /// <summary>
        /// Geraderücken aufrufen
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void geraderückenToolStripMenuItem_Click(object sender, EventArgs e)
        {
            btnAutodrew_Click(sender, e);
        }

        /// <summary>
        /// Twainquelle noch einmal auswählen.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void miSelectTwainToolStrip_Click(object sender, EventArgs e)
        {
            GetScanSource();
        }

        /// <summary>
        /// einstellungen "Twain-Optionsmaske einblenden vor dem scan" 4 x
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void _miShowPreScanWindowStrip_Click(object sender, System.EventArgs e)
        {
            // The click flips the check state and updates the menu text, the toolbar tooltip and
            // the status line. InitScanConfig reads the check state on the next scan.
            if (_miShowPreScanWindowStrip.Checked)
            {
                _miShowPreScanWindowStrip.Checked = false;
                _miShowPreScanWindowStrip.Text = "Twaindialog vor dem Scan angezeigen, aktuell inaktiv.";
                this.btnShowTwainPreScanOptions.ToolTipText = "Twaindialog vor dem Scan angezeigen, aktuell inaktiv.";
                statustext.Text = "Beim nächsten Scan wird das Eigenschaftenfenster der Twainquelle nicht mehr angezeigt. ";
            }
            else
            {
                _miShowPreScanWindowStrip.Checked = true;
                _miShowPreScanWindowStrip.Text = "Twaindialog vor dem Scan angezeigen, aktuell aktiv.";
                this.btnShowTwainPreScanOptions.ToolTipText = "Twaindialog vor dem Scan angezeigen, aktuell aktiv.";
                statustext.Text = "Beim nächsten Scan wird vorher das Eigenschaftenfenster der Twainquelle angezeigt. ";
            }
            // The toolbar button mirrors the menu item, and the new state is saved so it is
            // restored on the next start.
            this.btnShowTwainPreScanOptions.Checked = _miShowPreScanWindowStrip.Checked;
            pS.Dialog = _miShowPreScanWindowStrip.Checked;
            pS.Save();
        }



        #endregion




        #region Buttonaktionen


        private void miGetDir1ToolStrip_Click(object sender, EventArgs e)
        {
            GetDirectory();
        }

        private void btnScan_Click(object sender, System.EventArgs e)
        {
            // The scan button is disabled before GetScan runs; this handler does not enable it
            // again.
            btnScan.Enabled = false;
            GetScan();
        }

        private void btnAblage_Click(object sender, System.EventArgs e)
        {
            // Unlike the other database-save handlers, this one leaves _saveLocation unchanged.
            Save2Database(this._fileName, 0);
        }

        private void btnOpen_Click(object sender, System.EventArgs e)
        {
            OpenFile();
        }

        private void btnSource_Click(object sender, System.EventArgs e)
        {
            GetScanSource();
        }

        private void btnPDFA_Click(object sender, System.EventArgs e)
        {
            // Without the PDF/A licence, the button always ends up unchecked. The menu item and
            // the setting then copy the button's state.
            if (btnPDFA.Checked || !_LicPdfA)
            {
                btnPDFA.Checked = false;
            }
            else
            {
                btnPDFA.Checked = true;
            }
            miPDFA.Checked = btnPDFA.Checked;
            pS.PDFA = btnPDFA.Checked;
            pS.Save();
        }

        private void btnText_Click(object sender, System.EventArgs e)
        {
            // Without the text licence, the button always ends up unchecked. The menu item and the
            // setting then copy the button's state.
            if (btnText.Checked || !_LicPdfS)
            {
                btnText.Checked = false;
            }
            else
            {
                btnText.Checked = true;
            }
            miText.Checked = btnText.Checked;
            pS.Text = btnText.Checked;
            pS.Save();
        }







        #endregion

        /// <summary>
        /// Auswahl des Dateiformates in die Statuszeile setzen.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void cboTyp_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // nach der Auswahl aus dem ComboBox den Fokus weg vom Combobox
            // damit nur 1 Armierungsstadium frei ist.
            gdViewer1.Focus();

            // Both the index and the item text are stored, and the constructor restores the combo
            // box from the index.
            SetFormatItemChecked(cboTyp.SelectedIndex);
            pS.Typix = cboTyp.SelectedIndex;
            pS.Typ = cboTyp.Items[cboTyp.SelectedIndex].ToString();
            pS.Save();
            SetTypImage2Leer2(cboTyp.SelectedIndex);



            // For PDF formats, the text button is first disabled and then enabled only for the
            // text variants. For example, _pdfta enables both buttons, _pdft only btnText, and
            // TIFF, JPEG and PNG disable both.
            if (pS.Typ == _pdf || pS.Typ == _pdfa || pS.Typ == _pdft || pS.Typ == _pdfta)
            {
                btnText.Enabled = false;
                if (pS.Typ == _pdfa || pS.Typ == _pdfta) { btnPDFA.Enabled = true; }
                if (pS.Typ == _pdft || pS.Typ == _pdfta) { btnText.Enabled = true; }
            }
            else
            {
                btnPDFA.Enabled = false;
                btnText.Enabled = false;
            }

        }

        /// <summary>
        /// Selektierte Seite aus dem Dokument entfernen, wenn letzte Seite wird auch das Dokumetnt Geschlossen.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnDelActPage_Click(object sender, System.EventArgs e)
        {
            // The button is disabled and the toolbar and status bar are repainted right away. The
            // deletion then runs on the same UI thread, and without the Refresh calls these
            // changes would not show until it finished.
            btnDelActPage.Enabled = false;
            toolStrip1.Refresh();
            statustext.Text = "aktuelle Seite wird entfernt.";
            statustext.Refresh();
            this.miDelActPage_Click(sender, e);
        }

        /// <summary>
        /// Bild aus Bildliste anzeigen.
        /// </summary>
        /// <param name="imageId"></param>
        private void DisplayImage(int imageId)
        {
            // The viewer's current document is closed before the new image is shown. Then the
            // thumbnails are rebuilt from the same image id and the page is fitted to the viewer.
            gdViewer1.CloseDocument(true);

            this.gdViewer1.DisplayFromGdPictureImage(imageId);

            this.DisplayThumbnails(imageId);
            // DoEvents processes the queued messages, so the thumbnail list can repaint before the
            // zoom mode is changed.
            Application.DoEvents();

            this.gdViewer1.ZoomMode = ViewerZoomMode.ZoomModeFitToViewer;

            gdViewer1.Focus();
        }


        /// <summary>
        /// Bild in Thumbnails aufbereiten
        /// </summary>
        /// <param name="imageId"></param>
        private void DisplayThumbnails(int imageId)
        {
            // The whole list is rebuilt. For each TIFF page, a 100×100 high-quality thumbnail of
            // that page is made, copied into the image list and list view, and then released.
            int miniatureId = 0;

            // i starts at 1, so an image that reports no TIFF pages still gets one thumbnail of
            // the image as it is.
            int i = 1;
            int j = 1;

            if (imageId != 0)
            {
                this.setIconsVisible();

                listView1.SuspendLayout();

                // The image list scales each 100-pixel thumbnail into a 98-pixel slot.
                imageList1.ImageSize = new Size(98, 98);
                imageList1.Images.Clear();
                listView1.Items.Clear();

                GdPicture.GdPictureStatus result = _gdpictureImaging.TiffSelectPage(imageId, 1);

                if (_gdpictureImaging.TiffGetPageCount(imageId) > 0)
                {
                    i = _gdpictureImaging.TiffGetPageCount(imageId);
                }

                j = 1;
                while (j <= i)
                {
                    result = _gdpictureImaging.TiffSelectPage(imageId, j);

                    // A failed page selection is only logged, and the thumbnail is then made from
                    // whichever page is current.
                    if (result != GdPictureStatus.OK)
                    {
                        Debug.WriteLine("TiffSelectPage " + j.ToString() + ": " + result.ToString());
                    }

                    miniatureId = _gdpictureImaging.CreateThumbnailHQ(imageId, 100, 100, backroundcolor);
                    Debug.WriteLine("ThumbnailID: " + miniatureId);

                    System.Drawing.Bitmap b = _gdpictureImaging.GetBitmapFromGdPictureImage(miniatureId);
                    Debug.WriteLine("Image: " + b);
                    // new Bitmap copies the pixels, so the thumbnail can be released below without
                    // losing the picture. The key is the page number as text.
                    imageList1.Images.Add(j.ToString(), new Bitmap(b));
                    // The caption shows the document id and page number, and image index j - 1
                    // points at that page's thumbnail.
                    listView1.Items.Add(_documentID.ToString() + " : Seite " + j.ToString(), j - 1);


                    _gdpictureImaging.ReleaseGdPictureImage(miniatureId);
                    j++;
                }

                // A _bildNr outside 1 to item count falls back to page 1. For example, a value of
                // 5 after the document shrank to 3 pages becomes 1.
                if (_bildNr > listView1.Items.Count || _bildNr < 1)
                { _bildNr = 1; }

                // Selecting an item here raises the list's selection event, which shows that page
                // in the viewer.
                listView1.Items[_bildNr - 1].Selected = true;

                listView1.LargeImageList = imageList1;

                listView1.ResumeLayout();
            }
            else
            {
                setIconsInvisible();
            }
        }


        /// <summary>
        /// Aktuelles Bild in Thumbnails aufbereiten, vorhandenes ersetzen oder neues hinzufügen
        /// </summary>
        /// <param name="pBild"></param>
        private void DisplayThumbnail(int pBild)
        {
            // Only one entry is updated. If the image list holds fewer images than pBild, a new
            // image and list item are appended. Otherwise the image at pBild - 1 is replaced; for
            // example, pBild 2 with 3 images replaces index 1.
            int miniatureId = 0;

            if (this._documentID > 0)
            {
                // The thumbnail is taken from the page currently selected in the document.
                miniatureId = this._gdpictureImaging.CreateThumbnailHQ(this._documentID, 100, 100, backroundcolor);
                if (imageList1.Images.Count < pBild)
                {
                    imageList1.Images.Add(new Bitmap(this._gdpictureImaging.GetBitmapFromGdPictureImage(miniatureId)));
                    listView1.Items.Add(_documentID.ToString() + " : Seite " + pBild.ToString(), pBild - 1);
                    listView1.Refresh();
                }
                else
                {
                    imageList1.Images[pBild - 1] = new Bitmap(this._gdpictureImaging.GetBitmapFromGdPictureImage(miniatureId));
                }
                // The bitmap was already copied above, so the thumbnail image can be released
                // here.
                _gdpictureImaging.ReleaseGdPictureImage(miniatureId);
            }
        }

        /// <summary>
        /// This disables the same 17 page-editing, navigation and storage buttons that
        /// setIconsVisible enables, so the two methods always switch the whole set together.
        /// </summary>
        private void setIconsInvisible()
        {
            btnAblage.Enabled = false;
            btnAblageSplit.Enabled = false;
            btnFirst.Enabled = false;
            btnbefore.Enabled = false;
            btnNext.Enabled = false;
            btnLast.Enabled = false;
            btnPlus.Enabled = false;
            btnMinus.Enabled = false;
            btnPage.Enabled = false;
            btnUp.Enabled = false;
            btnDown.Enabled = false;
            btnDelActPage.Enabled = false;
            btn2Grey.Enabled = false;
            btn2SW.Enabled = false;
            btnAutodrew.Enabled = false;
            bnRotateRight90.Enabled = false;
            btnRotate180.Enabled = false;
        }

        private void setIconsVisible()
        {
            btnAblage.Enabled = true;
            btnAblageSplit.Enabled = true;
            btnFirst.Enabled = true;
            btnbefore.Enabled = true;
            btnNext.Enabled = true;
            btnLast.Enabled = true;
            btnPlus.Enabled = true;
            btnMinus.Enabled = true;
            btnPage.Enabled = true;
            btnUp.Enabled = true;
            btnDown.Enabled = true;
            btnDelActPage.Enabled = true;
            btn2Grey.Enabled = true;
            btn2SW.Enabled = true;
            btnAutodrew.Enabled = true;
            bnRotateRight90.Enabled = true;
            btnRotate180.Enabled = true;
        }

        /// <summary>
        /// The viewer and the thumbnail list are cleared before the image is released. _documentID
        /// is then set to 0, which the other methods read as no document.
        /// </summary>
        private void CloseCurrentDocument()
        {
            gdViewer1.CloseDocument();
            gdViewer1.Clear();
            // Clear removes both the items and the columns of the list.
            listView1.Clear();
            _gdpictureImaging.ReleaseGdPictureImage(_documentID);
            _documentID = 0;
        }

        // durch auswählen von Thumbnails wird das Gesamtbild angepasst.
        private void listView1_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // An empty list disables the page buttons. Otherwise the first selected item is
            // highlighted, its page is shown and its number is stored.
            if (listView1.Items.Count == 0)
            {
                setIconsInvisible();
            }
            else
            {
                setIconsVisible();

                // List index i maps to page i + 1 in both the image and the viewer. The loop
                // returns at the first selected item, so the colours of the other items are left
                // as they were.
                for (int i = 0; i <= listView1.Items.Count - 1; i++)
                {
                    // aktuelle Seite markiere
                    if ((listView1.Items[i].Selected == true))
                    {
                        listView1.Items[i].BackColor = selectedbrcolor;
                        listView1.Items[i].ForeColor = selectedtxtcolor;

                        listView1.Items[i].EnsureVisible();
                        System.Diagnostics.Debug.Print(sender + "_" + e);
                        _gdpictureImaging.TiffSelectPage(_documentID, i + 1);
                        this.gdViewer1.DisplayPage(i + 1);
                        _bildNr = i + 1;
                        return;
                    }
                }
            }
        }

        private void gdViewer1_Rotation(System.Drawing.RotateFlipType Rotation)
        {
            // Only the thumbnail of the page recorded in _bildNr is regenerated, not the whole
            // list.
            this.DisplayThumbnail(_bildNr);
            //Thumbnail neu generieren
        }

        private void gdViewer1_PageChanged()
        {
            // Any exception, such as an index out of range, is only written to debug output.
            try
            {
                if (listView1.Items.Count > 0)
                {
                    // Unselected items get the normal colours, and the last selected index is
                    // remembered. Then the item for the viewer's current page is selected and
                    // highlighted, and the remembered item is deselected. For example, item 0
                    // selected and current page 3 gives item 2 selected and item 0 deselected.
                    if (_gdpictureImaging.TiffGetCurrentPage(_documentID) > 0)
                    {
                        int dummy = 0;
                        for (int i = 0; i <= listView1.Items.Count - 1; i++)
                        {
                            // aktuelle Seite merken
                            if ((listView1.Items[i].Selected == true))
                            {
                                dummy = i;
                            }
                            else
                            {
                                listView1.Items[i].BackColor = unselectedbrcolor;
                                listView1.Items[i].ForeColor = unselectedtxtcolor;
                            }
                        }
                        listView1.Items[_gdpictureImaging.TiffGetCurrentPage(_documentID) - 1].Selected = true;
                        listView1.Items[_gdpictureImaging.TiffGetCurrentPage(_documentID) - 1].BackColor = selectedbrcolor;
                        listView1.Items[_gdpictureImaging.TiffGetCurrentPage(_documentID) - 1].ForeColor = selectedtxtcolor;


                        listView1.Items[dummy].Selected = false;
                    }
                }
            }
            catch (Exception ex)
            {
                System.Diagnostics.Debug.Print(ex.ToString());
            }
        }

        private void CheckTwainState()
        {
            // The TWAIN state, the last condition code and the last result code are read and
            // written to debug output.
            TwainStatus state = _gdpictureImaging.TwainGetState();
            TwainConditionCode conditionCode = _gdpictureImaging.TwainGetLastConditionCode();
            TwainResultCode resultcode = _gdpictureImaging.TwainGetLastResultCode();

            System.Diagnostics.Debug.Print("TwainStatus:" + _gdpictureImaging.TwainGetState().ToString()+"( RC: "+resultcode.ToString()+"/ CC: "+conditionCode.ToString()+")");

            // Only in the pre-session state are the names of the current and the default TWAIN
            // source looked up and logged.
            if (_gdpictureImaging.TwainGetState() == TwainStatus.TWAIN_PRESESSION)
            {
                System.Diagnostics.Debug.Print("TwainStatus:" + _gdpictureImaging.TwainGetState().ToString());
                string CurrentTwainSource = _gdpictureImaging.TwainGetCurrentSourceName(this.Handle);
                string DefaultTwainSource = _gdpictureImaging.TwainGetDefaultSourceName(this.Handle);
                System.Diagnostics.Debug.Print(CurrentTwainSource + "/" + DefaultTwainSource);
                bool aktiv = true;
                if (aktiv == false)
                {
                    btnScan.Visible = false;
                }
                System.Diagnostics.Debug.Print("TwainStatus:" + _gdpictureImaging.TwainGetState().ToString() + "(" + aktiv.ToString());

            }
        }

        /// <summary>
        /// Scaneinstellungen
        /// </summary>
        private void InitScanConfig()
        {
            // HideUI is the inverse of the pre-scan dialog option: with that option checked, the
            // source's own settings window appears before scanning.
            _gdpictureImaging.TwainSetHideUI(!(_miShowPreScanWindowStrip.Checked));
            _gdpictureImaging.TwainSetIndicators(true);

            // One menu option drives both automatic page size and automatic border detection.
            _gdpictureImaging.TwainSetAutoSize(
                        miAutomatischeAnpassungDerGroesseToolStrip.Checked
                );
            _gdpictureImaging.TwainSetAutomaticBorderDetection(
                        miAutomatischeAnpassungDerGroesseToolStrip.Checked);

            // Automatic brightness follows the contrast menu option, while contrast itself is
            // always set to 0.
            _gdpictureImaging.TwainSetAutoBrightness
                        (miAutomatischDenKontrastAnpassenToolStrip.Checked);
            _gdpictureImaging.TwainSetContrast(0);

            // Beidseitiger Scan
            _gdpictureImaging.TwainEnableDuplex(miBeidseitigScannenToolStrip.Checked);

            // Automatic feeding and automatic scanning are switched on for every scan, whatever
            // the menu options are.
            _gdpictureImaging.TwainSetAutoFeed(true);

            _gdpictureImaging.TwainSetAutoScan(true);

            // The resolution is always 200, whatever the menu options are.
            _gdpictureImaging.TwainSetResolution(200);

            // Mehrere Seiten gleichzeitig scannen
            if (miMehrSeitenScantoolStrip.Checked)
            {
                _gdpictureImaging.TwainSetXferCount(1);
            }
            else
            {
                _gdpictureImaging.TwainSetXferCount(1);
            }

            // SW-Scan
            if (miScanSwToolStrip.Checked)
            {
                // The colour options are applied in the order black-and-white (1 bit), grey (8
                // bits), RGB at 8 bits and RGB at 16 bits. If several are checked, the last one
                // applied overrides the earlier pixel type and bit depth.
                _gdpictureImaging.TwainSetPixelType(TwainPixelType.TWPT_BW);
                _gdpictureImaging.TwainSetBitDepth(1);
            }

            // Grau-Scan
            if (miScanGrauToolStrip.Checked)
            {
                _gdpictureImaging.TwainSetPixelType(TwainPixelType.TWPT_GRAY);
                _gdpictureImaging.TwainSetBitDepth(8);
            }

            // Farbe1-Scan (256)
            if (miScanFarbig1ToolStrip.Checked)
            {
                _gdpictureImaging.TwainSetPixelType(TwainPixelType.TWPT_RGB);
                _gdpictureImaging.TwainSetBitDepth(8);
            }

            // Farbe2-Scan (65536/1mb)
            if (miScanFarbig2ToolStrip.Checked)
            {
                _gdpictureImaging.TwainSetPixelType(TwainPixelType.TWPT_RGB);
                _gdpictureImaging.TwainSetBitDepth(16);
            }

        }
    }
}

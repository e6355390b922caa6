/*
 * Scans, opens, stamps and saves the control's current document, which is held as a GdPicture
 * image id in _documentID, where 0 means no document. A scan runs either through EZTwain, which
 * acquires DIBs one at a time and gathers them into a multipage TIFF, or through TwainScanClass,
 * whose OnComplete event hands back the finished document id. Opened image files are also turned
 * into multipage TIFF documents, and they are appended to the current one when the menu item for
 * several scans in one document is checked. SaveFile is the common writer: it sets the OCR and
 * PDF/A menu checks from pS.Typ, lets checkAndSetDemo stamp a notice when an add-on license is
 * missing, and then picks a GdPicture save call by file extension. Save2Database wraps it by
 * closing the document and TWAIN, raising SaveDocumentToDatabaseEvent and deleting the written
 * file.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.IO;
using System.Diagnostics;
using GdPicture;
using System.Reflection;
using System.Runtime.InteropServices;

namespace braraVio.AddOns.Dms.DirectScan.GuiLibrary
{
    public partial class ScanUserControl : UserControl
    {

        #region Methods
        /// <summary>
        /// Starts one scan. When EZTwain is selected the whole scan runs here and now; otherwise
        /// the work is handed to a TwainScanClass object and finishes later in oTSC_OnComplete or
        /// oTSC_OnError.
        /// </summary>
        private void GetScan()
        {
            // The GUID keeps every temporary name unique, even when two scans start within the
            // same second and get the same timestamp.
            string temporaryFileName = Guid.NewGuid().ToString();

            // directory is joined without a separator, so it must already end with a backslash;
            // GetDirectory adds one to a folder the user picks, and its cancel value ".\\" already
            // has one.
            _fileName = directory + "orgDMSTmp" + DateTime.Now.ToString("yyMMddhhmmss") + temporaryFileName + ".TIFF";


            // Unless scans are collected into one document, each scan starts a new one; resetting
            // _documentID to 0 makes both scan paths below create a fresh multipage TIFF.
            if (miMehrereScannsInEinDokumentToolStrip.Checked == false)
            {
                _documentID = 0;
            }

            if (this.mi_UseEzTwainScan.Checked)
            {
                // UseEzTwainScan re-enables btnScan itself, so this path needs nothing further
                // from GetScan.
                UseEzTwainScan();
            }
            else
            {

                // The default TWAIN source name is read once and is used both to open the source
                // and in the messages shown to the user.
                string scannerName = _gdpictureImaging.TwainGetDefaultSourceName(this.Handle);

                int mehrSeitenScan;
                int docId = 0;
                DialogResult retryScannerInit = DialogResult.OK;
                // The loop repeats while opening the source or the online check fails; Retry tries
                // again, and only Cancel leaves GetScan without scanning.
                while (!(_gdpictureImaging.TwainOpenSource(this.Handle, scannerName) && _gdpictureImaging.TwainIsDeviceOnline()))
                {
                    statustext.Text = "Scanner nicht ansprechbar. Kein Scan ausgeführt. " + _gdpictureImaging.TwainGetState().ToString();

                    retryScannerInit = MessageBox.Show("Kann den Scanner " + scannerName + " nicht ansprechen.",
                        "braraVio DMS DirektScan",
                        MessageBoxButtons.RetryCancel, MessageBoxIcon.Error);

                    if (retryScannerInit == DialogResult.Cancel)
                    {
                        return;
                    }

                }

                // Waiting for paper happens only when the device reports a feeder and the feeder
                // option is checked; flatbed use skips the check.
                if (_gdpictureImaging.TwainHasFeeder() && miEinzugJa.Checked == true)
                {
                    while (!(_gdpictureImaging.TwainIsFeederLoaded()))
                    {
                        retryScannerInit = MessageBox.Show("Bitte das Scanobjekt in den Einzug des '" + scannerName + "' einlegen!",
                            "braraVio DMS DirektScan",
                            MessageBoxButtons.RetryCancel, MessageBoxIcon.Warning);

                        if (retryScannerInit == DialogResult.Cancel)
                        {
                            return;
                        }

                    }
                }

                // A docId of 0 passed to Init means start a new document. This is chosen when
                // collecting is off, or when it is on but no document exists yet.
                if (!miMehrereScannsInEinDokumentToolStrip.Checked || _documentID == 0)
                {
                    mehrSeitenScan = 0;
                    _documentID = 0;
                    docId = 0;
                }

                else
                {
                    // A current document that reports 0 TIFF pages is a single image and is first
                    // converted to a multipage TIFF, so the new pages can be appended to it.
                    // _documentID then holds the new id.
                    if (_documentID > 0 && _gdpictureImaging.TiffGetPageCount(_documentID) == 0)
                    {
                        _documentID = _gdpictureImaging.TiffCreateMultiPageFromGdPictureImage(_documentID);
                    }


                    mehrSeitenScan = _gdpictureImaging.TiffGetPageCount(_documentID);
                    docId = _documentID;
                }

                statustext.Text = "Scannen beginnen ...";

                // InitScanConfig runs before the scan object is created and started, so anything
                // it sets is in place when Init begins the scan.
                InitScanConfig();




                // Both handlers are attached before Init. Completion and errors are reported only
                // through these events, so a handler attached after Init could miss them.
                TwainScanClass _oTSC = new TwainScanClass();
                _oTSC.OnComplete += new TwainScanClass.OnCompleteEventHandler(oTSC_OnComplete);
                _oTSC.OnError += new TwainScanClass.OnErrorEventHandler(oTSC_OnError);

                // The menu checks are passed as flags for multipage, duplex and 90° or 180°
                // rotation, and _LicOSDDS is passed with them, so the scan object receives the
                // current settings.
                _oTSC.Init(_gdpictureImaging, docId, this, _LicOSDDS, miMehrSeitenScantoolStrip.Checked, miBeidseitigScannenToolStrip.Checked, miBildUm90GradDrehenToolStrip.Checked, miBildUm180GradDrehenToolStrip.Checked);
            }
        }

        /// <summary>
        /// Scans through EZTwain when Eztwain3.dll sits next to the running assembly. Each acquired
        /// page is added to _documentID, shown in the viewer and added as a thumbnail; stamping
        /// happens when _LicOSDDS is false.
        /// </summary>
        private void UseEzTwainScan()
        {
            //Prüfung auf Existenz der EZTwain.dll-Datei
            FileInfo thisFileInfo = new FileInfo(Assembly.GetExecutingAssembly().Location);
            var directory = thisFileInfo.Directory.ToString();
            // The DLL is looked up only in the assembly's folder; if it is missing, no scan runs
            // and only the status text reports it.
            thisFileInfo = new FileInfo(directory + @"\Eztwain3.dll");


            if (thisFileInfo.Exists == true)
            {

                statustext.Text = "Die DLL für den alternativen Scan wird geladen.";
                Weldaria.EZTwain.EZTwain.ApplicationLicense("LICENSEE_PLACEHOLDER", 0);
                Weldaria.EZTwain.EZTwain.LogFile(1);

                // The three colour options are checked one after another, so if more than one is
                // checked the last SetPixelType call wins (colour over greyscale over black and
                // white). If none is checked, EZTwain keeps its current pixel type.
                if (miScanSwToolStrip.Checked == true)
                {
                    Weldaria.EZTwain.EZTwain.SetPixelType(0);
                } //SW

                if (miScanGrauToolStrip.Checked == true)
                {
                    // Greyscale is the only mode that also sets a bit depth, here 8 bits.
                    Weldaria.EZTwain.EZTwain.SetPixelType(1); //Graustufen 
                    Weldaria.EZTwain.EZTwain.SetBitDepth(8);
                }

                if (miScanFarbig2ToolStrip.Checked == true)
                {
                    Weldaria.EZTwain.EZTwain.SetPixelType(2);
                }  //Farbe





                if (miBeidseitigScannenToolStrip.Checked == true)
                {
                    Weldaria.EZTwain.EZTwain.EnableDuplex(true);//Duplex 

                }
                else
                {
                    Weldaria.EZTwain.EZTwain.EnableDuplex(false);//Duplex 
                }

                // The source's own dialog is hidden unless the pre-scan window menu item is
                // checked.
                Weldaria.EZTwain.EZTwain.SetHideUI(!_miShowPreScanWindowStrip.Checked);

                IntPtr mydib;

                // The source name comes from GdPicture's TWAIN default, so both scan paths use the
                // same device.
                string scannerName = _gdpictureImaging.TwainGetDefaultSourceName(this.Handle);

                if (Weldaria.EZTwain.EZTwain.OpenSource(scannerName))
                {
                    // A transfer count of -1 with multi-transfer on takes every page the source
                    // delivers; otherwise exactly one page is transferred.
                    if (miMehrSeitenScantoolStrip.Checked == true)
                    {
                        Weldaria.EZTwain.EZTwain.SetXferCount(-1);
                        Weldaria.EZTwain.EZTwain.SetMultiTransfer(true);
                    }
                    else
                    {
                        Weldaria.EZTwain.EZTwain.SetXferCount(1);
                        Weldaria.EZTwain.EZTwain.SetMultiTransfer(false);
                    }
                    // Each pass acquires one DIB until EZTwain reports IsDone. A zero pointer is
                    // skipped, so a pass that returns no image adds no page.
                    do
                    {

                        mydib = Weldaria.EZTwain.EZTwain.Acquire(this.Handle);
                        if (mydib != IntPtr.Zero)
                        {
                            // The DIB becomes a GdPicture image that is used only to create or
                            // extend the document; it is released at the end of the pass.
                            int imageID = _gdpictureImaging.CreateGdPictureImageFromDIB(mydib);

                            gdViewer1.ZoomMode = GdPicture.ViewerZoomMode.ZoomModeFitToViewer;

                            int docId = _documentID;
                            int resolution;
                            double height;
                            double width;

                            // The first page of a new document creates the multipage TIFF and
                            // fills the full thumbnail list. Later pages are appended and add one
                            // thumbnail each.
                            if (_documentID == 0)
                            {
                                _documentID = _gdpictureImaging.TiffCreateMultiPageFromGdPictureImage(imageID);
                                if (_LicOSDDS == false)
                                {
                                    docId = _documentID;
                                    resolution = Convert.ToInt16(_gdpictureImaging.GetVerticalResolution(docId));
                                    // These are integer steps because GetHeight and GetWidth
                                    // return int. For 2480 x 3508 pixels: 3508/5=701,
                                    // 701*3508=2459108, /2480=991. The result depends on the
                                    // page's aspect ratio.
                                    height = _gdpictureImaging.GetHeight(docId) / 5 * _gdpictureImaging.GetHeight(docId) / _gdpictureImaging.GetWidth(docId);
                                    // For a width of 2480 at 300 dpi: 2480/25=99, *300=29700,
                                    // /300=99. Both values are converted to Int16 for DrawText.
                                    width = _gdpictureImaging.GetWidth(docId) / 25 * 300 / resolution;
                                    _gdpictureImaging.DrawText(docId, "   braraVio\r\n DirektScan\r\nDemolizenz", 10, Convert.ToInt16(height), Convert.ToInt16(width), GdPicture.FontStyle.FontStyleRegular, Color.LightBlue, "Arial", false);
                                }
                                gdViewer1.DisplayFromGdPictureImage(_documentID);
                                // After the append, the page count is also the number of the
                                // newest page, which is used for the status text and the
                                // thumbnail.
                                _bildNr = _gdpictureImaging.TiffGetPageCount(_documentID);
                                statustext.Text = "Seite " + _bildNr.ToString() + " gescannt.";
                                DisplayThumbnails(_documentID);
                            }
                            else
                            {
                                _gdpictureImaging.TiffAppendPageFromGdPictureImage(_documentID, imageID);
                                if (_LicOSDDS == false)
                                {
                                    docId = _documentID;
                                    // Selecting the last page (pages are numbered from 1) makes
                                    // the stamp land on the page that was just appended and not on
                                    // an earlier one.
                                    _gdpictureImaging.TiffSelectPage(docId, _gdpictureImaging.TiffGetPageCount(docId));
                                    resolution = Convert.ToInt16(_gdpictureImaging.GetVerticalResolution(docId));
                                    height = _gdpictureImaging.GetHeight(docId) / 5 * _gdpictureImaging.GetHeight(docId) / _gdpictureImaging.GetWidth(docId);
                                    width = _gdpictureImaging.GetWidth(docId) / 25 * 300 / resolution;
                                    _gdpictureImaging.DrawText(docId, "   braraVio\r\n DirektScan\r\nDemolizenz", 10, Convert.ToInt16(height), Convert.ToInt16(width), GdPicture.FontStyle.FontStyleRegular, Color.LightBlue, "Arial", false);
                                }

                                gdViewer1.DisplayFromGdPictureImage(_documentID);
                                gdViewer1.DisplayLastPage();
                                _bildNr = _gdpictureImaging.TiffGetPageCount(_documentID);
                                statustext.Text = "Seite " + _bildNr.ToString() + " gescannt.";
                                DisplayThumbnail(_bildNr);
                            }
                            // The thumbnail added just above is the last list item, so the newest
                            // page is the one selected.
                            this.listView1.Items[listView1.Items.Count - 1].Selected = true;
                            this.listView1.Refresh();
                            // The temporary image and the DIB are freed in every pass that got an
                            // image, so a long feeder run does not keep one buffer per page.
                            _gdpictureImaging.ReleaseGdPictureImage(imageID);
                            Weldaria.EZTwain.EZTwain.DIB_Free(mydib);
                        }

                    } while (!Weldaria.EZTwain.EZTwain.IsDone());
                    // The source is closed only after the loop ends, so that all transfers in a
                    // multi-page run share one open session.
                    Weldaria.EZTwain.EZTwain.CloseSource();

                }
                // EZTwain's last error code is checked even when OpenSource failed, so a failed
                // open is also reported.
                if (Weldaria.EZTwain.EZTwain.LastErrorCode() != 0)
                {
                    Weldaria.EZTwain.EZTwain.ReportLastError("Unable to scan.");
                }
            }
            else
            {
                this.statustext.Text = "Scan per EZTwain nicht möglich, weil die Eztwain3.Dll nicht gefunden wurde";
            }

            // This runs on every path, including a missing DLL, and selects and scrolls to the
            // last thumbnail whenever any exist.
            if (listView1.Items.Count > 0)
            {
                listView1.Items[listView1.Items.Count - 1].Selected = true;
                listView1.Refresh();
                listView1.Items[listView1.Items.Count - 1].EnsureVisible();
                statustext.Text = "Mit Seite " + _bildNr.ToString() + " Scannvorgang beendet.";
            }
            this.btnScan.Enabled = true;
        }

        /// <summary>
        /// Called by TwainScanClass when a scan has finished, with the resulting document id.
        /// </summary>
        private void oTSC_OnComplete(int dID)
        {
            _documentID = dID;
            DisplayImage(_documentID);
            // With multipage scanning on, another GetScan starts while the default source opens
            // and paper is still in the feeder. Each completion can chain the next scan until the
            // feeder is empty. The && order means the source is opened only when the option is
            // checked.
            if (miMehrSeitenScantoolStrip.Checked && _gdpictureImaging.TwainOpenDefaultSource(Handle) && _gdpictureImaging.TwainIsFeederLoaded())
            {
                GetScan();
            }
            statustext.Text = "Scanprozess beendet";
            btnScan.Enabled = true;
        }

        /// <summary>
        /// Errors from TwainScanClass are only shown in the status bar and written to debug output.
        /// btnScan is not re-enabled here.
        /// </summary>
        private void oTSC_OnError(string Message)
        {
            statustext.Text = ":" + Message;
            Debug.Print("Fehlermeldung OnError: " + Message);
        }
        /// <summary>
        /// Sets the status text from any thread. Off the UI thread, the call is marshalled back
        /// through Invoke with the same message, so save2file_OnSavingEnded can use it from a
        /// background save.
        /// </summary>
        private void StatusText(string message)
        {
            if (this.statustext.InvokeRequired)
            {
                dlgStatusText d = new dlgStatusText(StatusText);
                this.statustext.Invoke(d, new object[] { message });
            }
            else
            {
                statustext.Text = message;
            }
        }

        /// <summary>
        /// Shows TWAIN's source selection dialog. After a choice, it checks the TWAIN state: if the
        /// source is only open, it opens the default source, turns duplex off and shows btnScan
        /// only when that open succeeded.
        /// </summary>
        private void GetScanSource()
        {
            bool wieoft = false;
            string ScannerName = _gdpictureImaging.TwainGetDefaultSourceName(this.Handle);
            TwainStatus twainState = _gdpictureImaging.TwainGetState();

            // A false result means the user cancelled or selection failed; only the cancel message
            // is shown then.
            if (_gdpictureImaging.TwainSelectSource(this.Handle))
            {
                var currentSourceName = _gdpictureImaging.TwainGetCurrentSourceName(this.Handle);
                var defaultSourceName = _gdpictureImaging.TwainGetDefaultSourceName(this.Handle);
                Debug.Print("vor dem Wechsel:" + currentSourceName + ".../" + defaultSourceName + wieoft.ToString());

                // CheckTwainState runs before and after the state handling, which brackets any
                // change made by opening the source.
                CheckTwainState();



                statustext.Text = "Die aktuelle Scannerquelle ist '" + defaultSourceName;

                // In the enabled state nothing is changed; only the state is logged.
                if (_gdpictureImaging.TwainGetState() == TwainStatus.TWAIN_SOURCE_ENABLED)
                {
                    Debug.Print("TwainStatus:" + _gdpictureImaging.TwainGetState().ToString());
                }

                else if (_gdpictureImaging.TwainGetState() == TwainStatus.TWAIN_SOURCE_OPEN)
                {
                    bool bo;
                    // The open result decides whether btnScan is visible, so a source that cannot
                    // be opened hides the scan button.
                    bo = _gdpictureImaging.TwainOpenDefaultSource(this.Handle);
                    Debug.Print("Twain-Öffnen-Status:" + _gdpictureImaging.TwainGetState().ToString() + "(" + bo.ToString());


                    if (bo == true)
                    {
                        _gdpictureImaging.TwainEnableDuplex(false);
                        this.btnScan.Visible = true;
                    }
                    else
                    {
                        this.btnScan.Visible = false;
                    }

                    Debug.Print("TwainStatus:" + _gdpictureImaging.TwainGetState().ToString());
                }
                else
                {
                    Debug.Print("TwainStatus:" + _gdpictureImaging.TwainGetState().ToString());
                }
                Debug.Print("nach dem Wechsel:" + currentSourceName + ".../" + defaultSourceName + wieoft.ToString());
                CheckTwainState();

                btnScan.Enabled = true;
                // The name shown here is the default source name read right after selection,
                // before the source was opened.
                statustext.Text = "Die aktuelle Scannerquelle ist nun: '" + defaultSourceName;


            }
            else
            {
                Debug.Print("TwainStatus:" + _gdpictureImaging.TwainGetState().ToString());
                statustext.Text = "Die Wahl der Scannerquelle wurde abgebrochen.";
            }
        }



        /// <summary>
        /// Lets the user pick an image file and loads it as a multipage TIFF document, which then
        /// replaces or extends _documentID.
        /// </summary>
        private void OpenFile()
        {
            // The TIFF pattern *.TIF* matches both .tif and .tiff. The last entry shows all files,
            // and unsupported extensions are rejected after the dialog.
            fd.Filter = "MultiPage TIFF-Bilddateien (*.TIF/*.TIFF)|*.TIF*" +
          "| GIF-Bilddateien (*.GIF)|*.GIF|JPG-Bilddateien (*.JPG)|*.JPG|PNG-Bilddateien (*.PNG)|*.PNG|Alle Dateien (*.*)|*.*";

            if (fd.ShowDialog() != DialogResult.OK)
            {

                statustext.Text = "Datei Öffnen abgebrochen.";
                return;
            }
            FileInfo fi = new FileInfo(fd.FileName);
            // The extension is compared in upper case, so .jpg and .JPG both match.
            string filetype = fi.Extension.ToUpper();
            int docId = 0;
            switch (filetype)
            {
                case ".JPG":
                case ".GIF":
                case ".PNG":
                    docId = _gdpictureImaging.CreateGdPictureImageFromFile(fd.FileName);
                    // Single images are converted to a multipage TIFF right away, so opened files
                    // can be appended and saved like scans. The first id is replaced by the TIFF
                    // id.
                    docId = _gdpictureImaging.TiffCreateMultiPageFromGdPictureImage(docId);
                    break;

                case ".TIFF":
                case ".TIF":
                    docId = _gdpictureImaging.TiffCreateMultiPageFromFile(fd.FileName);
                    break;
                default:
                    MessageBox.Show("Das Format " + filetype + " wird zum Öffnen derzeit nicht unterstützt.",
                        "braraVio DMS DirektScan",
                        MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;


            }
            // Either load call yields 0 on failure; GetStat supplies the GdPicture status that
            // explains it.
            if (docId == 0)
            {
                var msg = "Datei konnte nicht geöffnet werden: " + _gdpictureImaging.GetStat();
                statustext.Text = msg;
                MessageBox.Show(msg, "braraVio DMS DirektScan",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            // A new file becomes the current document and its path becomes _fileName. When
            // collecting is on and a document exists, the file is appended and _fileName keeps the
            // earlier name.
            if (miMehrereScannsInEinDokumentToolStrip.Checked == false || _documentID == 0)
            {
                _documentID = docId;
                _fileName = fd.FileName;
            }
            else
            {
                _documentID = AppendPicture(_documentID, docId);
            }

            FileInfo fi2 = new FileInfo(fd.FileName);
            // The folder of the opened file becomes the starting folder of the shared dialog fd
            // for the next open.
            fd.InitialDirectory = fi2.DirectoryName;
            DisplayImage(_documentID);
            // docId is the id of the loaded file; after an append, this differs from _documentID.
            statustext.Text = "Dokument Nr. " + docId + " aus Datei '" + _fileName + "' geöffnet";

        }





        /// <summary>
        /// Appends image pdocId2 as a new page of document pdocID1 and returns pdocID1 unchanged.
        /// The GdPicture status of the append is not checked here.
        /// </summary>
        private int AppendPicture(int pdocID1, int pdocId2)
        {
            _gdpictureImaging.TiffAppendPageFromGdPictureImage(pdocID1, pdocId2);
            return pdocID1;
        }

        /// <summary>
        /// Asks for a target file and saves _documentID there through SaveFile. Any exception from
        /// SaveFile, including a cancelled check.jpg search, is shown in a message box.
        /// </summary>
        private void SaveAs()
        {
            if (_documentID == 0)
            {
                statustext.Text = "Bitte beachten: Ohne Dokument keine Ablage einer Datei.";
                MessageBox.Show("Bitte beachten: Ohne Dokument keine Ablage einer Datei.",
                    "braraVio DMS DirektScan",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            FileDialog sfd = new SaveFileDialog();

            // A pS.Typ of a single space means no type is set. The filter then has no PDF entry,
            // so it has four entries and index 1 is TIFF.
            if (pS.Typ == " ")
            {
                sfd.Filter = "Multi Page TIFF (*.tiff)|*.TIFF|JPG (*.JPG)|*.jpg|PNG (*.PNG)|*.png|" +
                "Alle Dateien (*.*)|*.*";
                sfd.FilterIndex = 1;
            }
            else
            {
                sfd.Filter = "Multi Page TIFF (*.tiff)|*.TIFF|JPG (*.JPG)|*.jpg|PNG (*.PNG)|*.png|PDF (*.PDF)|*.pdf|" +
                "Alle Dateien (*.*)|*.*";
                // FilterIndex is 1-based, so 5 is the all-files entry of the five-entry filter.
                // The checks below replace it when pS.Typ names a known type.
                sfd.FilterIndex = 5;
            }
            if (pS.Typ == _tif) sfd.FilterIndex = 1;
            if (pS.Typ == _jpg) sfd.FilterIndex = 2;
            if (pS.Typ == _png) sfd.FilterIndex = 3;
            // All four PDF variants select entry 4, which is PDF in the filter with PDF.
            if (pS.Typ == _pdf || pS.Typ == _pdfa || pS.Typ == _pdft || pS.Typ == _pdfta) sfd.FilterIndex = 4;


            if (sfd.ShowDialog() == DialogResult.OK)
            {

                try
                {
                    statustext.Text = "Das Dokument wird gespeichert ...";
                    Refresh();

                    SaveFile(_documentID, sfd.FileName);
                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message, "braraVio DMS DirektScan",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                return;
            }

            statustext.Text = "Datei speichern abgebrochen: " + sfd.FileName;
        }

        /// <summary>
        /// Saves the current document to a file and hands that file to SaveDocumentToDatabaseEvent
        /// together with pLocation2save. The file is deleted once the handlers return.
        /// </summary>
        public void Save2Database(string filename, int pLocation2save)
        {
            // No selection, or the entry made of three spaces, falls back to the first type in the
            // list.
            if (cboTyp.SelectedItem == null || cboTyp.SelectedItem.ToString() == "   ") cboTyp.SelectedIndex = 0;
            string pDocType = cboTyp.SelectedItem.ToString();
            // Every type name containing PDF is reduced to "PDF" before the file name is passed
            // through ChangeFileTyp.
            if (pDocType.Contains("PDF")) pDocType = "PDF";
            filename = ChangeFileTyp(pDocType, filename);
            if (_documentID > 0)
            {
                statustext.Text = "Das Dokument an braraVio übergeben ...";
                Refresh();
                // FullName turns a relative name into an absolute path, so the event receives the
                // same path that SaveFile wrote.
                FileInfo myFileInfo = new FileInfo(filename);
                filename = myFileInfo.FullName;
                // If SaveFile throws, nothing after it runs: the document stays open, no event is
                // raised and no file is deleted. A caller of this public method gets the
                // exception.
                SaveFile(_documentID, filename);
                // The document, TIFF handle and TWAIN source and manager are all closed before the
                // event is raised, so the handler gets a finished file and the control holds no
                // scan resources.
                CloseCurrentDocument();
                _gdpictureImaging.TiffCloseMultiPageFile(_documentID);
                _gdpictureImaging.TwainCloseSource();
                _gdpictureImaging.TwainCloseSourceManager(this.Handle);

                if (this.SaveDocumentToDatabaseEvent != null)
                    this.SaveDocumentToDatabaseEvent(this, new SaveDocumentToDatabaseEventArgs(filename, pLocation2save));

                // The file is removed as soon as the handlers return, so a handler must read or
                // copy it synchronously.
                if (File.Exists(filename)) File.Delete(filename);
            }

            else
            {
                statustext.Text = "Bitte beachten: Ohne Dokument keine Ablage einer Datei.";
                MessageBox.Show("Bitte beachten: Ohne Dokument keine Ablage einer Datei.",
                    "braraVio DMS DirektScan",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Sets directory, the folder for temporary scan files. Cancelling falls back to the
        /// relative ".\\", which points to the process's current directory.
        /// </summary>
        private void GetDirectory()
        {
            FolderBrowserDialog fb = new FolderBrowserDialog();

            DirectoryInfo currentDir = new DirectoryInfo(".");


            if (fb.ShowDialog() != DialogResult.OK)
            {
                directory = ".\\";
                Debug.Print("akt.Pfad:" + directory.ToString());
                statustext.Text = "Aktueller Ordner zum Speichern: '" + directory.ToString() + "'";
                return;
            }
            // The status text is set before the trailing backslash is added, so it shows the path
            // as the dialog returned it.
            directory = fb.SelectedPath;
            Debug.Print("aktueller Pfad:" + directory.ToString());
            statustext.Text = "Aktueller Ordner zum Speichern: '" + directory.ToString() + "'";

            // The trailing backslash is needed because GetScan appends the file name directly to
            // directory.
            if (!directory.EndsWith(@"\"))
            { directory += @"\"; }

        }

        /// <summary>
        /// Returns the folder of the OCR dictionary, which is recognised by a check.jpg inside it.
        /// The default is a Dictionary folder beside the assembly unless an earlier choice set
        /// _ocrDirChanged.
        /// </summary>
        private string GetWorkdirectory()
        {
            string dir = Assembly.GetExecutingAssembly().Location;
            string dictpath = "";
            if (!_ocrDirChanged)
            {
                FileInfo fi = new FileInfo(dir);
                dictpath = fi.DirectoryName + @"\Dictionary";
            }
            else
            {
                dictpath = _dictpath;
            }
            var check = dictpath + @"\check.jpg";

            // fd is shared with OpenFile, so its starting folder is saved here and restored on
            // both exits.
            string x = fd.InitialDirectory;
            // pS is reloaded before the loop may change OCRDirectory and save it again.
            pS.Reload();


            while (!File.Exists(dictpath + @"\check.jpg"))
            {
                MessageBox.Show("Suchen Sie im folgenden Dateidialogfenster.\n" +
                    "die Datei 'check.jpg' im Verzeichnis 'Dictionary'\n" +
                    "damit der Texterkennungsprozess ordnungsgemäß gestartet werden kann!",
                    "braraVio DirektScan", MessageBoxButtons.OK, MessageBoxIcon.Error);



                // The filter and file name of the shared dialog are overwritten. This is harmless
                // for OpenFile, which sets its own filter each time.
                fd.Filter = "Prüfdatei (check.jpg)|*.JPG";
                fd.FileName = "check.jpg";
                // Cancelling the dialog stops the save; otherwise the loop only ends once
                // check.jpg exists.
                if (fd.ShowDialog() != DialogResult.OK)
                {
                    fd.InitialDirectory = x;
                    throw new ApplicationException("Die Datei 'check.jpg' wurde nicht gewählt. Speichern abgebrochen.");
                }
                check = fd.FileName;

                // The folder of the chosen file becomes the new dictionary path. It is kept in
                // _dictpath and saved in pS, so later calls skip the search; the loop checks again
                // for check.jpg there.
                FileInfo fi = new FileInfo(check);
                dictpath = fi.DirectoryName;
                _ocrDirChanged = true;
                _dictpath = dictpath;
                pS.OCRDirectory = dictpath;
                pS.Save();
            }
            fd.InitialDirectory = x;
            return dictpath;
        }

        /// <summary>
        /// Throws when the last GdPicture status of p is not OK, with that status in the message.
        /// </summary>
        public static void CheckStatus(GdPictureImaging p)
        {
            if (p.GetStat() != GdPictureStatus.OK)
            {
                throw new Exception(string.Format("GdPicture-Fehler: {0}", p.GetStat().ToString()));
            }
        }

        /// <summary>
        /// Writes document imageId to fileName in the format given by its extension. Failures and
        /// refused saves surface as exceptions, so callers must catch them.
        /// </summary>
        private void SaveFile(int imageId, string fileName)
        {
            GdPictureStatus status = GdPictureStatus.OK;

            FileInfo fi = new FileInfo(fileName);

            string filetype = fi.Extension.ToUpper();


            int sichAÄndern = 0;


            // With no type set, a .PDF extension becomes ".PDF ", which matches no case below, so
            // the save is refused as an unsupported format.
            if (pS.Typ == " " && filetype == ".PDF") filetype = ".PDF ";

            // Each PDF variant in pS.Typ sets the OCR and PDF/A menu checks, which the PDF branch
            // reads later; other types leave the checks as they are.
            if (pS.Typ == _pdf)
            {
                miText.Checked = false;
                miPDFA.Checked = false;
            }
            if (pS.Typ == _pdfa)
            {
                miText.Checked = false;

                miPDFA.Checked = true;
            }
            if (pS.Typ == _pdft)
            {
                miText.Checked = true;
                miPDFA.Checked = false;
            }
            if (pS.Typ == _pdfta)
            {
                miText.Checked = true;
                miPDFA.Checked = true;
            }

            // pS.End is saved as false before writing and set to true only after a successful
            // save, so a failed or aborted save leaves it false in the settings.
            pS.End = false;
            pS.Save();
            startThread.Initialisation();

            // The result is the image id, or 0 when stamping a demo notice failed. Only a positive
            // value lets the save go ahead.
            sichAÄndern = checkAndSetDemo(imageId, pS.Typ);

            if (sichAÄndern > 0)
            {

                bool _BlockForImportTest = false;
                if (_BlockForImportTest == true)
                {
                    Save2File save2file = new Save2File();
                    save2file.OnSavingEnded += new Save2File.SavingEnded(save2file_OnSavingEnded);
                    save2file.Save(_gdpictureImaging, imageId, fileName, _dictpath, miText.Checked, miPDFA.Checked, pS, _pdfTitle, _pdfAuthor, _pdfTheme, _pdfKeyWords, _pdfCreator, _FontName, _ocrDirChanged, _tiffCompression, _Quality);
                }
                else
                {


                    // The extension picks the writer; .TIF and .TIFF share one branch.
                    switch (filetype)
                    {
                        case ".JPG":
                            // _Quality is the JPEG quality setting. JPG and PNG read the outcome
                            // from GetStat, while TIFF and plain PDF get a status back directly.
                            _gdpictureImaging.SaveAsJPEG(imageId, fileName, _Quality);
                            status = _gdpictureImaging.GetStat();
                            break;
                        case ".PNG":
                            _gdpictureImaging.SaveAsPNG(imageId, fileName);
                            status = _gdpictureImaging.GetStat();
                            break;
                        case ".TIFF":
                        case ".TIF":
                            Debug.Print("TIFF Datei speichern.");

                            // Several pages need the multipage writer. A document that is not
                            // editable is skipped and reported as an error.
                            if (_gdpictureImaging.TiffGetPageCount(imageId) > 1)
                            {
                                if (_gdpictureImaging.TiffIsEditableMultiPage(imageId))
                                {
                                    status = _gdpictureImaging.TiffSaveMultiPageToFile(imageId, fileName, _tiffCompression);
                                }
                                else
                                {
                                    Debug.Print("TIFF ist nicht editierbar!.");
                                    status = GdPictureStatus.GenericError;
                                }
                            }
                            else
                            {
                                // A single page goes through SaveAsTIFF with the same compression
                                // setting.
                                status = _gdpictureImaging.SaveAsTIFF(imageId, fileName, _tiffCompression);
                            }
                            if (status == GdPictureStatus.OK)
                            {
                                // Only a successful TIFF save updates _fileName; the other formats
                                // leave it unchanged.
                                _fileName = fileName;
                            }
                            break;
                        case ".PDF":

                            bool _Ocr;
                            _Ocr = miText.Checked;
                            bool _Pdfa;
                            _Pdfa = miPDFA.Checked;

                            if (_Ocr)
                            {
                                // The dictionary path is resolved first. If the user cancels the
                                // check.jpg search, the ApplicationException ends the save before
                                // any file is written.
                                _dictpath = GetWorkdirectory();

                                // OCR output is only written when _PDFCompression is 99; any
                                // other value is reported as an error.
                                if (_PDFCompression == 99)
                                {
                                    Debug.Print("PdfDatei mit OCR Erkennung speichern.");
                                    // Both PDF writers take a multipage TIFF. A single image is
                                    // converted first, and the converted id replaces only the
                                    // local imageId; _documentID is not touched.
                                    if (_gdpictureImaging.TiffIsMultiPage(imageId))
                                    {
                                        // OCR uses the English Tesseract dictionary from
                                        // _dictpath. _Pdfa selects PDF/A output, and the PDF
                                        // metadata fields come from the control's settings.
                                        _gdpictureImaging.PdfOCRCreateFromMultipageTIFF(imageId, GdPicture.TesseractDictionary.TesseractDictionaryEnglish, _dictpath, "", fileName, _Pdfa, _pdfTitle, _pdfAuthor, _pdfTheme, _pdfKeyWords, _pdfCreator);
                                        status = _gdpictureImaging.GetStat();
                                    }
                                    else
                                    {
                                        Debug.Print("Vor dem Speichern des PDF internes Format auf Multipage umgestellt.");
                                        imageId = _gdpictureImaging.TiffCreateMultiPageFromGdPictureImage(imageId);
                                        _gdpictureImaging.PdfOCRCreateFromMultipageTIFF(imageId, GdPicture.TesseractDictionary.TesseractDictionaryEnglish, _dictpath, "", fileName, _Pdfa, _pdfTitle, _pdfAuthor, _pdfTheme, _pdfKeyWords, _pdfCreator);
                                        status = _gdpictureImaging.GetStat();
                                    }
                                }
                                else
                                {
                                    status = GdPictureStatus.GenericError;
                                }
                            }
                            else
                            {
                                Debug.Print("PdfDatei ohne OCR Erkennung speichern.");
                                if (_gdpictureImaging.TiffIsMultiPage(imageId))
                                {
                                    status = _gdpictureImaging.PdfCreateFromMultipageTIFF(imageId, fileName, _Pdfa, _pdfTitle, _pdfAuthor, _pdfTheme, _pdfKeyWords, _pdfCreator);
                                }
                                else
                                {
                                    Debug.Print("Vor dem Speichern des PDF internes Format auf Multipage umgestellt.");
                                    imageId = _gdpictureImaging.TiffCreateMultiPageFromGdPictureImage(imageId);
                                    status = _gdpictureImaging.PdfCreateFromMultipageTIFF(imageId, fileName, _Pdfa, _pdfTitle, _pdfAuthor, _pdfTheme, _pdfKeyWords, _pdfCreator); ;
                                }
                            }

                            break;
                        default:
                            throw new ApplicationException
                                ("Das Format " + filetype + " wird zum Speichern nicht unterstützt.");
                    }
                    #region event
                    // The placeholders take the outcome word and then the file name.
                    var msg = "Datei {0} {1} gespeichert.";


                    if (status == GdPictureStatus.OK)
                    {
                        msg = string.Format(msg, "erfolgreich", fileName);
                        statustext.Text = msg;

                    }
                    else
                    {
                        msg = string.Format(msg, "nicht erfolgreich", fileName);

                        statustext.Text = msg;
                        // The exception carries the GdPictureStatus in its Data under that key, so
                        // catchers can read the exact status.
                        var e = new ApplicationException(msg + "\n" + status.ToString());
                        e.Data.Add("GdPictureStatus", status);
                        throw e;
                    }
                    pS.End = true;
                    pS.Save();
                }
            }
            else
            {
                // Reached when checkAndSetDemo returned 0; the message suggests a missing
                // _FontName font as the cause.
                throw new ApplicationException
                    ("Speichern mit Demolizenzaufdruck nicht möglich. Fehlt vielleicht die Schriftart " + _FontName + "?");

            }
            #endregion
        }

        private void progressW_OnRunning(string Status)
        {
        }

        /// <summary>
        /// Goes through StatusText so the status can be updated safely even when the event is
        /// raised off the UI thread.
        /// </summary>
        private void save2file_OnSavingEnded(string Status)
        {
            StatusText(Status);
        }

        /// <summary>
        /// Decides by pS.Typ whether a missing add-on license needs a stamp. JPG, PNG, TIFF and
        /// PDF/A need _LicPdfA, text PDF needs _LicPdfS, and PDF/A with text is stamped only when
        /// both are missing. Plain PDF and unknown types pass unchanged.
        /// </summary>
        private int checkAndSetDemo(int pImageId, string Typ)
        {

            bool testtiffaendierbar = _gdpictureImaging.TiffIsEditableMultiPage(pImageId);
            bool testtiff = _gdpictureImaging.TiffIsMultiPage(pImageId);
            int pages = 1;
            // pages stays 1 unless the image is a multipage TIFF.
            if (_gdpictureImaging.TiffIsMultiPage(pImageId)) { pages = _gdpictureImaging.TiffGetPageCount(pImageId); }
            int seiten = _gdpictureImaging.TiffGetPageCount(pImageId);
            switch (pS.Typ)
            {
                case _pdf:
                    return pImageId;
                case _jpg:
                    if (_LicPdfA == false)
                    {
                        // For JPG and PNG the last argument 1 limits the stamp to the current
                        // page. The other stamping types pass 0, which stamps every page of a
                        // multipage document.
                        return DemoStempel(pImageId, "PDFA", pages, 1);
                    }
                    break;
                case _png:
                    if (_LicPdfA == false)
                    {
                        return DemoStempel(pImageId, "PDFA", pages, 1);
                    }
                    break;
                case _tif:
                    if (_LicPdfA == false)
                    {
                        return DemoStempel(pImageId, "PDFA", pages, 0);
                    }
                    break;
                case _pdfa:
                    if (_LicPdfA == false)
                    {
                        return DemoStempel(pImageId, "PDFA", pages, 0);
                    }
                    break;
                case _pdft:
                    if (_LicPdfS == false)
                    {
                        return DemoStempel(pImageId, "OCR", pages, 0);
                    }
                    break;
                case _pdfta:
                    if (_LicPdfA == false && _LicPdfS == false)
                    {
                        return DemoStempel(pImageId, "OCRA", pages, 0);
                    }
                    break;
                default:
                    return pImageId;
            }
            return pImageId;

        }

        /// <summary>
        /// Draws a light-blue license notice in the _FontName font and returns pImage, or 0 if any
        /// DrawText reported a non-OK status. _bildNr and the viewer page are restored afterwards.
        /// </summary>
        private int DemoStempel(int pImage, string pTyp, int pPages, int pOne)
        {
            string MyBlueText = "";
            int docId = pImage;
            int oldPage = _bildNr;
            // The text depends on which license is missing; any other pTyp leaves it empty.
            if (pTyp == "PDFA") { MyBlueText = "   AddOn Lizenz\r\n" + "OSDDSPDFA fehlt!"; }
            if (pTyp == "OCR") { MyBlueText = "   AddOn Lizenz\r\n" + "OSDDSOCR fehlt!"; }
            if (pTyp == "OCRA") { MyBlueText = "  AddOn Lizenzen\r\n" + "OCR+PDFA fehlen"; }

            int Height = _gdpictureImaging.GetHeight(pImage);
            int Width = _gdpictureImaging.GetWidth(pImage);
            int resolution = Convert.ToInt16(_gdpictureImaging.GetVerticalResolution(pImage));
            // height is fixed at 5. For width, a 2480-pixel-wide page at 300 dpi gives 2480/26=95,
            // *200=19000, /300=63, in integer steps.
            double height = 5;
            double width = _gdpictureImaging.GetWidth(pImage) / 26 * 200 / resolution;

            // Every page is stamped only for a multipage TIFF with more than one page and pOne 0;
            // otherwise only the current page is stamped.
            if (_gdpictureImaging.TiffIsMultiPage(pImage) && _gdpictureImaging.TiffGetPageCount(pImage) > 1 && pOne == 0)
            {
                for (int x = 1; x <= _gdpictureImaging.TiffGetPageCount(pImage); x++)
                {
                    // Each page is selected before drawing so the text lands on it. The viewer and
                    // its thumbnail are updated page by page, so the stamp is visible at once.
                    _gdpictureImaging.TiffSelectPage(pImage, x);
                    _gdpictureImaging.DrawText(pImage, MyBlueText, 10, Convert.ToInt16(height), Convert.ToInt16(width), GdPicture.FontStyle.FontStyleRegular, Color.LightBlue, _FontName, false);
                    if (_gdpictureImaging.GetStat() != GdPictureStatus.OK) docId = 0;
                    gdViewer1.DisplayPage(x);
                    DisplayThumbnail(x);
                }
            }
            else
            {
                _gdpictureImaging.DrawText(pImage, MyBlueText, 10, Convert.ToInt16(height), Convert.ToInt16(width), GdPicture.FontStyle.FontStyleRegular, Color.LightBlue, _FontName, false);
                if (_gdpictureImaging.GetStat() != GdPictureStatus.OK) docId = 0;
            }
            // The page shown before stamping is restored, since the loop leaves the viewer on the
            // last page.
            _bildNr = oldPage;
            gdViewer1.DisplayPage(_bildNr);
            return docId;


        }


        #endregion

    }
}

/*
 * Handles the scan control's menu and button events: scan settings, output format, image filters,
 * page navigation, zoom, rotation and moving pages. Setting toggles flip a menu item's Checked
 * state and write a status line, and many of them also persist the state into pS and call Save;
 * the filter toggles keep only the Checked state, which ApplyImageFilters reads when it is given
 * an image ID. The output format is chosen through cboTyp: SetFormatItemVisible has to run first
 * so the _idx fields hold the combo positions that the format handlers assign to SelectedIndex,
 * and SetFormatItemChecked mirrors one combo index onto both format menus. Page commands share
 * _documentID, where a positive value means a document is loaded, and the 1-based page counter
 * _bildNr, which is bounded by the thumbnail count in listView1. Button handlers forward to the
 * matching menu handler so both paths behave the same.
 */
using System;

using System.Windows.Forms;

using System.Drawing;
using System.Drawing.Text;
using System.Drawing.Imaging;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.IO;

using GdPicture;

namespace braraVio.AddOns.Dms.DirectScan.GuiLibrary
{
    /// <summary>
    /// The Windows Forms control to scan in a picturebox or gdviewer
    /// </summary>
    public partial class ScanUserControl : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Builds a file name with a new extension that does not yet exist on disk, numbering it as
        /// "name(n).ext" when needed. Example: "C:\scan\doc(3).tif" with "pdf" becomes
        /// "C:\scan\doc.pdf" if that file is free, otherwise "C:\scan\doc(3).pdf",
        /// "C:\scan\doc(4).pdf" and so on. The argument is overwritten and returned, so the caller
        /// only sees the new name through the return value.
        /// </summary>
        private string ChangeFileTyp(string extentionWithoutDot, string filename)
        {
            string myfilename = filename;
            // Treats a dot within the last five characters as the start of an extension, which
            // covers extensions of up to four letters. The name must be at least five characters
            // long for this Substring call.
            if (filename.Substring(filename.Length - 5, 5).Contains("."))
            {
                // Cuts at the first dot inside that five-character tail. For "doc(3).tif" the tail
                // ").tif" has its dot at offset 1, so the length is 10 - 5 + 1 = 6 and the result
                // is "doc(3)".
                myfilename = filename.Substring(0, filename.Length - 5 + filename.Substring(filename.Length - 5, 5).IndexOf("."));
            }
            // Counter for the "(n)" suffix. It starts at 0 unless an existing bracketed number is
            // found, so numbering continues from that number.
            int zaehler = 0;
            if (myfilename.Contains("(") && myfilename.Contains(")"))
            {
                int from = 0;
                int to = 0;
                // The first pass moves from to just after the last "(", and the remaining text
                // then holds no "(", so the loop ends after one pass. Both positions refer to the
                // last bracket pair.
                while (myfilename.Substring(from).Contains("("))
                {
                    from = myfilename.LastIndexOf("(") + 1;
                    to = myfilename.LastIndexOf(")");
                }
                // Requires the "(" to sit at index 1 or later and a ")" after it. For "doc(3)":
                // from = 4 and to = 5, so the text between them is "3".
                if (from > 1 && to > from)
                {
                    // Non-numeric text in the brackets, for example "(draft)", makes the
                    // conversion throw. The counter then stays 0, but the bracket part is still
                    // removed below.
                    try
                    {
                        string s_from = myfilename.Substring(from, to - from);
                        zaehler = Convert.ToInt32(s_from);
                    }
                    catch (Exception)
                    {
                        // ignore Exception
                    }
                    
                    // Drops the "(" and everything after it, so "doc(3)" becomes "doc" and the
                    // suffix can be rebuilt.
                    myfilename = myfilename.Substring(0, from - 1);
                }
            }
            string fullname = myfilename + "." + extentionWithoutDot;
            // Tries the plain name first, then "(counter)" versions with a rising counter until no
            // file with that name exists. The check runs at call time only, so a file created
            // later with the same name is not detected here.
            while (System.IO.File.Exists(fullname))
            {
                fullname = myfilename + "(" + zaehler + ")." + extentionWithoutDot;
                zaehler++;
            }
            filename = fullname;
            return filename;
        }

        /// <summary>
        /// Set all known image fillters in the system before or after scanning.
        /// </summary>
        /// <param name="ImageID">The ImageID to work on</param>
        private void ApplyImageFilters(int ImageID)
        {
            if ((Convert.ToDouble(miAutomatischRauschenEntfernenToolStrip.Checked) == 1) & (_gdpictureImaging.GetBitDepth(ImageID) == 1))
            {
                _gdpictureImaging.FxBitonalRemoveIsolatedDots2x2(ImageID);
            }

            // The grey and black/white conversions are separate ifs, so both run in this order if
            // both items are checked. The scan-mode click handlers uncheck each other to prevent
            // this.
            if (miScanGrauToolStrip.Checked)
            {
                _gdpictureImaging.ConvertTo8BppGrayScale(ImageID);
            }

            if (miScanSwToolStrip.Checked)
            {
                _gdpictureImaging.ConvertTo1Bpp(ImageID);
            }
            // Both rotation items checked means 90 + 180 degrees, applied as a single 270-degree
            // turn. This matches the status texts in the rotation click handlers.
            if ((Convert.ToDouble(miBildUm180GradDrehenToolStrip.Checked) == 1) & (Convert.ToDouble(miBildUm90GradDrehenToolStrip.Checked) == 1))
            {
                _gdpictureImaging.Rotate(ImageID, System.Drawing.RotateFlipType.Rotate270FlipNone);
            }
            else
            {
                if (Convert.ToDouble(miBildUm90GradDrehenToolStrip.Checked) == 1)
                {
                    _gdpictureImaging.Rotate(ImageID, System.Drawing.RotateFlipType.Rotate90FlipNone);
                }
                if (Convert.ToDouble(miBildUm180GradDrehenToolStrip.Checked) == 1)
                {
                    _gdpictureImaging.Rotate(ImageID, System.Drawing.RotateFlipType.Rotate180FlipNone);
                }
            }

            // Deskewing and black-border cropping run after the rotation, so they work on the
            // image in its final orientation.
            if (Convert.ToDouble(miAutomatischGeraderueckenToolStrip.Checked) == 1)
            {
                _gdpictureImaging.AutoDeskew(ImageID);
            }

            if (Convert.ToDouble(miAutomatischSchwarzeRaenderEntfernenToolStrip.Checked) == 1)
            {
                _gdpictureImaging.CropBlackBordersEx(ImageID);
            }
        }

        /// <summary>
        /// Marks the chosen format in both format menus. The first group (items with the 1 suffix
        /// and the bild/textUndBild items) and the second group (the Ablageart items) each get
        /// exactly one checked entry if the text of cboTyp.Items[index] equals one of the seven
        /// format strings. If the text matches none of them, every item is unchecked. The index
        /// must be valid for cboTyp.Items.
        /// </summary>
        private void SetFormatItemChecked(int index)
        {
            SetTypImage2Leer2(index);
            if (cboTyp.Items[index].ToString() == _tif) 
            { tIFFToolStripMenuItem1.Checked = true; } 
            else { tIFFToolStripMenuItem1.Checked = false; }

            if (cboTyp.Items[index].ToString() == _jpg) 
            { jPGToolStripMenuItem1.Checked = true; } 
            else { jPGToolStripMenuItem1.Checked = false; }

            if (cboTyp.Items[index].ToString() == _png) 
            { pNGToolStripMenuItem1.Checked = true; }
            else { pNGToolStripMenuItem1.Checked = false; }

            if (cboTyp.Items[index].ToString() == _pdf) 
            { bildPDFToolStripMenuItem.Checked = true; } 
            else { bildPDFToolStripMenuItem.Checked = false; }

            if (cboTyp.Items[index].ToString() == _pdfa) 
            { bildPDFAToolStripMenuItem.Checked = true; }
            else { bildPDFAToolStripMenuItem.Checked = false; }
            
            if (cboTyp.Items[index].ToString() == _pdft) 
            { textUndBildPdfToolStripMenuItem.Checked = true; } 
            else { textUndBildPdfToolStripMenuItem.Checked = false; }
            
            if (cboTyp.Items[index].ToString() == _pdfta) 
            { textUndBildPDFAToolStripMenuItem1.Checked = true; } 
            else { textUndBildPDFAToolStripMenuItem1.Checked = false; }
            
            if (cboTyp.Items[index].ToString() == _tif) 
            { tIFFToolStripMenuItem.Checked = true; } 
            else { tIFFToolStripMenuItem.Checked = false; }

            if (cboTyp.Items[index].ToString() == _jpg) 
            { jPGToolStripMenuItem.Checked = true; } 
            else { jPGToolStripMenuItem.Checked = false; }

            if (cboTyp.Items[index].ToString() == _png) 
            { pNGToolStripMenuItem.Checked = true; } 
            else { pNGToolStripMenuItem.Checked = false; }

            if (cboTyp.Items[index].ToString() == _pdf) 
            { pDFBildToolStripMenuItem.Checked = true; }
            else { pDFBildToolStripMenuItem.Checked = false; }

            if (cboTyp.Items[index].ToString() == _pdfa) 
            { pDFANurBilderToolStripMenuItem.Checked = true; } 
            else { pDFANurBilderToolStripMenuItem.Checked = false; }

            if (cboTyp.Items[index].ToString() == _pdft) 
            { pDFMitToolStripMenuItem.Checked = true; } 
            else { pDFMitToolStripMenuItem.Checked = false; }

            if (cboTyp.Items[index].ToString() == _pdfta) 
            { textUndBildPDFAToolStripMenuItem.Checked = true; } 
            else { textUndBildPDFAToolStripMenuItem.Checked = false; }
        }

        /// <summary>
        /// Shows only the format menu items whose format text appears in cboTyp and records each
        /// item's combo position in the matching _idx field. The format click handlers rely on
        /// these fields, so this method has to run after cboTyp is filled and before those menus
        /// are used.
        /// </summary>
        private void SetFormatItemVisible()
        {
            // Hides all fourteen items first, so formats missing from the combo stay hidden. Their
            // _idx fields keep whatever value they had before.
            tIFFToolStripMenuItem1.Visible = false;
            jPGToolStripMenuItem1.Visible = false;
            pNGToolStripMenuItem1.Visible = false;
            bildPDFToolStripMenuItem.Visible = false;
            bildPDFAToolStripMenuItem.Visible = false;
            textUndBildPdfToolStripMenuItem.Visible = false;
            textUndBildPDFAToolStripMenuItem1.Visible = false;

            tIFFToolStripMenuItem.Visible = false;
            jPGToolStripMenuItem.Visible = false;
            pNGToolStripMenuItem.Visible = false;
            pDFBildToolStripMenuItem.Visible = false;
            pDFANurBilderToolStripMenuItem.Visible = false;
            pDFMitToolStripMenuItem.Visible = false;
            textUndBildPDFAToolStripMenuItem.Visible = false;


            // If a format text occurs more than once in cboTyp, the later index wins because each
            // match overwrites the _idx field.
            for (int i = 0; i < cboTyp.Items.Count; i++)
            {
                if (cboTyp.Items[i].ToString() == _tif)
                {
                    tIFFToolStripMenuItem1.Visible = true;
                    tIFFToolStripMenuItem.Visible = true;
                    _idxTif = i;
                }
                if (cboTyp.Items[i].ToString() == _jpg) 
                { 
                    jPGToolStripMenuItem1.Visible = true; 
                    jPGToolStripMenuItem.Visible = true; 
                    _idxJpg = i;
                }
                if (cboTyp.Items[i].ToString() == _png) 
                { 
                    pNGToolStripMenuItem1.Visible = true; 
                    pNGToolStripMenuItem.Visible = true; 
                    _idxPng = i;
                }
                if (cboTyp.Items[i].ToString() == _pdf) 
                { 
                    bildPDFToolStripMenuItem.Visible = true; 
                    pDFBildToolStripMenuItem.Visible = true; 
                    _idxPdf = i;
                }

                if (cboTyp.Items[i].ToString() == _pdfa) 
                { 
                    bildPDFAToolStripMenuItem.Visible = true; 
                    pDFANurBilderToolStripMenuItem.Visible = true; 
                    _idxPdfa = i;
                }

                if (cboTyp.Items[i].ToString() == _pdft) 
                { 
                    textUndBildPdfToolStripMenuItem.Visible = true; 
                    pDFMitToolStripMenuItem.Visible = true; 
                    _idxPdft = i;
                }

                if (cboTyp.Items[i].ToString() == _pdfta) 
                { 
                    textUndBildPDFAToolStripMenuItem1.Visible = true; 
                    textUndBildPDFAToolStripMenuItem.Visible = true; 
                    _idxPdfta = i;
                }
            }
        }

        /// <summary>
        /// Forwards to the pre-scan window handler and then repaints the whole control.
        /// </summary>
        private void btnShowTwainPreScanOptions_Click(object sender, EventArgs e)
        {
            _miShowPreScanWindowStrip_Click(sender, e);
            this.Refresh();
        }

        /// <summary>
        /// The format handlers in the first group only move the combo selection. Any other reaction
        /// happens wherever the combo selection change is handled.
        /// </summary>
        private void tIFFToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            cboTyp.SelectedIndex = _idxTif;
        }

        private void jPGToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            cboTyp.SelectedIndex = _idxJpg;
        }

        private void pNGToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            cboTyp.SelectedIndex = _idxPng;
        }

        private void bildPDFToolStripMenuItem_Click(object sender, EventArgs e)
        {
            cboTyp.SelectedIndex = _idxPdf;
        }

        private void bildPDFAToolStripMenuItem_Click(object sender, EventArgs e)
        {
            cboTyp.SelectedIndex = _idxPdfa;
        }

        private void textUndBildPDFToolStripMenuItem_Click(object sender, EventArgs e)
        {
            cboTyp.SelectedIndex = _idxPdft;
        }

        private void textUndBildPDFAToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            cboTyp.SelectedIndex = _idxPdfta;
        }

        #region Main menu callback routines

        #region Einrichtung
        /// <summary>
        /// The setup toggles follow one pattern: invert Checked, describe the effect for the next
        /// scan in statustext, then write the new state into pS and call Save so it is kept.
        /// </summary>
        private void miBeidseitigScannenToolStrip_Click(object sender, EventArgs e)
        {
            if (miBeidseitigScannenToolStrip.Checked)
            {
                miBeidseitigScannenToolStrip.Checked = false;
                statustext.Text = "Beim nächsten Scan wird nur einseitig gescannt.";
            }
            else
            {
                miBeidseitigScannenToolStrip.Checked = true;
                statustext.Text = "Beim nächsten Scan wird die Vorder- und Rückseite gescannt.";
            }
            pS.Zweiseitig = miBeidseitigScannenToolStrip.Checked;
            pS.Save();
        }

        private void miMehrSeitenScantoolStrip_Click(object sender, EventArgs e)
        {
            if (miMehrSeitenScantoolStrip.Checked)
            {
                miMehrSeitenScantoolStrip.Checked = false;
                statustext.Text = "Beim nächsten Scan wird nur 1 Seite gescannt, auch wenn mehrere im Einzug liegen. ";
            }
            else
            {
                miMehrSeitenScantoolStrip.Checked = true;
                statustext.Text = "Beim nächsten Scanvorgang können vom Scanner mehrere Seiten gescannt werden. ";
            }
            // The checked state meaning "several pages per scan" is stored in pS.EineSeite as it
            // is.
            pS.EineSeite = miMehrSeitenScantoolStrip.Checked;
            pS.Save();
        }

        private void miMehrereScannsInEinDokumentToolStrip_Click(object sender, EventArgs e)
        {
            if (miMehrereScannsInEinDokumentToolStrip.Checked)
            {
                miMehrereScannsInEinDokumentToolStrip.Checked = false;
                statustext.Text = "Ab dem nächsten Scan wird in ein neues Dokument gescannt. Das bisherige wird verworfen! ";
            }
            else
            {
                miMehrereScannsInEinDokumentToolStrip.Checked = true;
                statustext.Text = "Ab dem nächsten Scan wird immer in das gleiche Dokument gescannt. ";
            }
            pS.MultiScan = miMehrereScannsInEinDokumentToolStrip.Checked;
            pS.Save();
        }

        /// <summary>
        /// Behaves like a radio button: it checks black/white, clears grey and 16-bit colour, and
        /// stores all three flags so the saved settings stay consistent with each other.
        /// </summary>
        private void miScanSwToolStrip_Click(object sender, EventArgs e)
        {
            statustext.Text = "Beim nächsten Scan wird im Schwarz/Weiß-Modus gescannt. ";
            miScanSwToolStrip.Checked = true;
            miScanGrauToolStrip.Checked = false;
            miScanFarbig2ToolStrip.Checked = false;
            pS.SW = miScanSwToolStrip.Checked;
            pS.Grau = miScanGrauToolStrip.Checked;
            pS.Farbe = miScanFarbig2ToolStrip.Checked;
            pS.Save();
        }

        private void miScanGrauToolStrip_Click(object sender, EventArgs e)
        {
            statustext.Text = "Beim nächsten Scan wird im Graustufen-Modus gescannt. ";
            miScanSwToolStrip.Checked = false;
            miScanGrauToolStrip.Checked = true;
            miScanFarbig2ToolStrip.Checked = false;
            pS.SW = miScanSwToolStrip.Checked;
            pS.Grau = miScanGrauToolStrip.Checked;
            pS.Farbe = miScanFarbig2ToolStrip.Checked;
            pS.Save();
        }

        /// <summary>
        /// The status text reports the combined rotation. For example, turning 180 on while 90 is
        /// already on announces 270 degrees, which is what ApplyImageFilters applies. Only the
        /// Dreh180 flag is saved here.
        /// </summary>
        private void miBildUm180GradDrehenToolStrip_Click(object sender, EventArgs e)
        {
            if (miBildUm180GradDrehenToolStrip.Checked)
            {
                miBildUm180GradDrehenToolStrip.Checked = false;
                if (miBildUm90GradDrehenToolStrip.Checked)
                {
                    statustext.Text = "Beim nächsten Scan wird das Bild um 90 Grad gedreht.";
                }
                else
                {
                    statustext.Text = "Beim nächsten Scan wird das Bild nicht mehr gedreht.";
                }
            }
            else
            {
                miBildUm180GradDrehenToolStrip.Checked = true;
                if (miBildUm90GradDrehenToolStrip.Checked)
                {
                    statustext.Text = "Beim nächsten Scan wird das Bild um 270 Grad gedreht.";
                }
                else
                {
                    statustext.Text = "Beim nächsten Scan wird das Bild um 180 Grad gedreht.";
                }
            }
            pS.Dreh180 = miBildUm180GradDrehenToolStrip.Checked;
            pS.Save();
        }

        /// <summary>
        /// Mirrors the 180-degree handler. Turning 90 off while 180 is on leaves 180 degrees, and
        /// turning it on with 180 set gives 270. Only Dreh90 is saved.
        /// </summary>
        private void miBildUm90GradDrehenToolStrip_Click(object sender, EventArgs e)
        {
            if (miBildUm90GradDrehenToolStrip.Checked)
            {
                miBildUm90GradDrehenToolStrip.Checked = false;
                if (miBildUm180GradDrehenToolStrip.Checked)
                {
                    statustext.Text = "Beim nächsten Scan wird das Bild um 180 Grad gedreht.";
                }
                else
                {
                    statustext.Text = "Beim nächsten Scan wird das Bild nicht mehr gedreht.";
                }
            }
            else
            {
                miBildUm90GradDrehenToolStrip.Checked = true;
                if (miBildUm180GradDrehenToolStrip.Checked)
                {
                    statustext.Text = "Beim nächsten Scan wird das Bild um 270 Grad gedreht.";
                }
                else
                {
                    statustext.Text = "Beim nächsten Scan wird das Bild um 90 Grad gedreht.";
                }
            }
            pS.Dreh90 = miBildUm90GradDrehenToolStrip.Checked;
            pS.Save();
        }
        #endregion

        #region Ablageart
        /// <summary>
        /// Each storage-format handler selects the format's index recorded by SetFormatItemVisible,
        /// passes the new index to SetTypImage2Leer2, then sets the radio-button image on its own
        /// menu item and reports the chosen format.
        /// </summary>
        private void tIFFToolStripMenuItem_Click(object sender, EventArgs e)
        {
            cboTyp.SelectedIndex = _idxTif;
            SetTypImage2Leer2(cboTyp.SelectedIndex);
            tIFFToolStripMenuItem.Image = braraVio.AddOns.Dms.DirectScan.GuiLibrary.Properties.Resources.radiobutton2;
            statustext.Text = "Das Ablegen des Dokumentes (alle Seiten) im Format TIFF-Bild ist gewählt.";
        }

        private void jPGToolStripMenuItem_Click(object sender, EventArgs e)
        {
            cboTyp.SelectedIndex = _idxJpg;
            SetTypImage2Leer2(cboTyp.SelectedIndex);
            jPGToolStripMenuItem.Image = braraVio.AddOns.Dms.DirectScan.GuiLibrary.Properties.Resources.radiobutton2;
            statustext.Text = "Das Ablegen des Dokumentes (aktuelle Seite) im Format JPG-Bild ist gewählt.";
        }

        private void pNGToolStripMenuItem_Click(object sender, EventArgs e)
        {
            cboTyp.SelectedIndex = _idxPng;
            SetTypImage2Leer2(cboTyp.SelectedIndex);
            pNGToolStripMenuItem.Image = braraVio.AddOns.Dms.DirectScan.GuiLibrary.Properties.Resources.radiobutton2;
            statustext.Text = "Das Ablegen des Dokumentes (aktuelle Seite) im Format PNG-Bild ist gewählt.";
        }

        private void pDFBildToolStripMenuItem_Click(object sender, EventArgs e)
        {
            cboTyp.SelectedIndex = _idxPdf;
            SetTypImage2Leer2(cboTyp.SelectedIndex);
            pDFBildToolStripMenuItem.Image = braraVio.AddOns.Dms.DirectScan.GuiLibrary.Properties.Resources.radiobutton2;
            statustext.Text = "Das Ablegen des Dokumentes im Format Bild-PDF ist gewählt.";
        }

        private void pDFANurBilderToolStripMenuItem_Click(object sender, EventArgs e)
        {
            cboTyp.SelectedIndex = _idxPdfa;
            SetTypImage2Leer2(cboTyp.SelectedIndex);
            pDFANurBilderToolStripMenuItem.Image = braraVio.AddOns.Dms.DirectScan.GuiLibrary.Properties.Resources.radiobutton2;
            statustext.Text = "Das Ablegen des Dokumentes im Format Bild-PDF/A ist gewählt.";
        }

        private void pDFMitToolStripMenuItem_Click(object sender, EventArgs e)
        {
            cboTyp.SelectedIndex = _idxPdft;
            SetTypImage2Leer2(cboTyp.SelectedIndex);
            pDFMitToolStripMenuItem.Image = braraVio.AddOns.Dms.DirectScan.GuiLibrary.Properties.Resources.radiobutton2;
            statustext.Text = "Das Ablegen des Dokumentes im Format Text- und Bild-PDF ist gewählt.";
        }

        private void textUndBildPDFAToolStripMenuItem_Click(object sender, EventArgs e)
        {
            cboTyp.SelectedIndex = _idxPdfta;
            SetTypImage2Leer2(cboTyp.SelectedIndex);
            textUndBildPDFAToolStripMenuItem.Image = braraVio.AddOns.Dms.DirectScan.GuiLibrary.Properties.Resources.radiobutton2;
            statustext.Text = "Das Ablegen des Dokumentes im Format Text- und Bild- PDF/A ist gewählt.";
        }
        #endregion

        #region Image Filter
        /// <summary>
        /// Noise removal, border removal and deskew toggles are not written to pS. They live only
        /// in the menu item's Checked state for the current session, which ApplyImageFilters reads.
        /// </summary>
        private void miAutomatischRauschenEntfernenToolStrip_Click(object sender, EventArgs e)
        {
            if (miAutomatischRauschenEntfernenToolStrip.Checked)
            {
                statustext.Text = "Beim nächsten Scan wird Rauschen nicht automatisch entfernt. ";
                miAutomatischRauschenEntfernenToolStrip.Checked = false;
            }
            else
            {
                statustext.Text = "Beim nächsten Scan wird Rauschen automatisch entfernt. ";
                miAutomatischRauschenEntfernenToolStrip.Checked = true;
            }
        }

        private void miAutomatischSchwarzeRaenderEntfernenToolStrip_Click(object sender, EventArgs e)
        {
            if (miAutomatischSchwarzeRaenderEntfernenToolStrip.Checked)
            {
                statustext.Text = "Beim nächsten Scan werden Ränder nicht automatisch entfernt. ";
                miAutomatischSchwarzeRaenderEntfernenToolStrip.Checked = false;
            }
            else
            {
                statustext.Text = "Beim nächsten Scan werden schwarze Ränder automatisch entfernt. ";
                miAutomatischSchwarzeRaenderEntfernenToolStrip.Checked = true;
            }
        }

        /// <summary>
        /// Unlike the other filter toggles, the contrast setting is persisted into pS.Kontrast.
        /// </summary>
        private void miAutomatischDenKontrastAnpassenToolStrip_Click(object sender, EventArgs e)
        {
            if (miAutomatischDenKontrastAnpassenToolStrip.Checked)
            {
                statustext.Text = "Beim nächsten Scan wird der Kontrast nicht automatisch verändert. ";
                miAutomatischDenKontrastAnpassenToolStrip.Checked = false;
            }
            else
            {
                statustext.Text = "Beim nächsten Scan wird der Kontrast automatisch angepasst. ";
                miAutomatischDenKontrastAnpassenToolStrip.Checked = true;
            }
            pS.Kontrast = miAutomatischDenKontrastAnpassenToolStrip.Checked;
            pS.Save();
        }

        /// <summary>
        /// Selects 8-bit colour by clearing the other three scan-mode items. This handler does not
        /// write pS.
        /// </summary>
        private void miScanFarbig1ToolStrip_Click(object sender, EventArgs e)
        {
            statustext.Text = "Beim nächsten Scan wird im Farb-Modus 8 Bit gescannt. ";
            miScanSwToolStrip.Checked = false;
            miScanGrauToolStrip.Checked = false;
            miScanFarbig2ToolStrip.Checked = false;
            miScanFarbig1ToolStrip.Checked = true;
        }

        /// <summary>
        /// Selects 16-bit colour, clears the other three modes, and persists SW, Grau and Farbe
        /// from the current Checked states.
        /// </summary>
        private void miScanFarbig2ToolStrip_Click(object sender, EventArgs e)
        {
            statustext.Text = "Beim nächsten Scan wird im Farb-Modus 16 Bit gescannt. ";
            miScanSwToolStrip.Checked = false;
            miScanGrauToolStrip.Checked = false;
            miScanFarbig1ToolStrip.Checked = false;
            miScanFarbig2ToolStrip.Checked = true;
            pS.SW = miScanSwToolStrip.Checked;
            pS.Grau = miScanGrauToolStrip.Checked;
            pS.Farbe = miScanFarbig2ToolStrip.Checked;
            pS.Save();
        }

        private void miAutomatischeAnpassungDerGroesseToolStrip_Click(object sender, EventArgs e)
        {
            if (miAutomatischeAnpassungDerGroesseToolStrip.Checked)
            {
                statustext.Text = "Beim nächsten Scan wird die Größe nicht automatisch verändert. ";
                miAutomatischeAnpassungDerGroesseToolStrip.Checked = false;
            }
            else
            {
                statustext.Text = "Beim nächsten Scan wird die Größe automatisch angepasst. ";
                miAutomatischeAnpassungDerGroesseToolStrip.Checked = true;
            }
            pS.Autoformat = miAutomatischeAnpassungDerGroesseToolStrip.Checked;
            pS.Save();
        }

        private void miAutomatischGeraderueckenToolStrip_Click(object sender, EventArgs e)
        {
            if (miAutomatischGeraderueckenToolStrip.Checked)
            {
                statustext.Text = "Beim nächsten Scan wird das Bild nicht automatisch geradegedreht. ";
                miAutomatischGeraderueckenToolStrip.Checked = false;
            }
            else
            {
                statustext.Text = "Beim nächsten Scan wird das Bild automatisch geradegedreht. ";
                miAutomatischGeraderueckenToolStrip.Checked = true;
            }
        }

        /// <summary>
        /// Works only on a loaded document (_documentID &gt; 0). After converting, it redraws the
        /// current viewer page and refreshes the current page's thumbnail.
        /// </summary>
        private void miInGrauWandelnToolStrip_Click(object sender, EventArgs e)
        {
            if (_documentID > 0)
            {
                statustext.Text = "Umwandlung beginnt...";
                _gdpictureImaging.ConvertTo8BppGrayScale(_documentID);
                gdViewer1.DisplayPage(_bildNr);
                // Math.Max keeps the thumbnail page number at 1 or more even if the current TIFF
                // page comes back as 0.
                DisplayThumbnail(Math.Max(_gdpictureImaging.TiffGetCurrentPage(_documentID), 1));
                statustext.Text = "Einzelbild in Graustufen gewandelt";
            }
            else
            {
                statustext.Text = "Ohne Dokument keine Umwandlung in Graustufen. ";
            }
        }

        private void miInSWwandelnToolStrip_Click(object sender, EventArgs e)
        {
            if (_documentID > 0)
            {
                statustext.Text = "Umwandlung beginnt...";
                // Sets the contrast to the maximum value of 100 before reducing the image to 1 bit
                // deep, so the threshold step works on a high-contrast image.
                _gdpictureImaging.SetContrast(_documentID, 100);
                _gdpictureImaging.ConvertTo1Bpp(_documentID);
                gdViewer1.DisplayPage(_bildNr);
                DisplayThumbnail(Math.Max(_gdpictureImaging.TiffGetCurrentPage(_documentID), 1));
                statustext.Text = "Einzelbild in Schwarz/Weiß gewandelt";
            }
            else
            {
                statustext.Text = "Ohne Dokument keine Umwandlung in Schwarz/Weiß. ";
            }
        }

        #endregion

        #region Dokumentenseite
        /// <summary>
        /// Page navigation selects the page in the imaging object first and then shows the same
        /// page number in the viewer, keeping both in step with _bildNr.
        /// </summary>
        private void ersteSeiteToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (_documentID > 0)
            {
                _gdpictureImaging.TiffSelectPage(_documentID, 1);
                gdViewer1.DisplayPage(1);
                _bildNr = 1;
                statustext.Text = "Die erste Seite ist nun ausgewählt.";
            }
            else
            {
                statustext.Text = "Ohne Dokument kann keine erste Seite ausgewählt werden.";
            }
        }

        private void btnFirst_Click(object sender, EventArgs e)
        {
            ersteSeiteToolStripMenuItem_Click(sender, e);
        }

        private void vorherigeSeiteToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (_documentID > 0)
            {
                // Stays on page 1 when already at the start. The page is still reselected and
                // redisplayed.
                if (_bildNr > 1) { _bildNr--; }
                _gdpictureImaging.TiffSelectPage(_documentID, _bildNr);
                gdViewer1.DisplayPage(_bildNr);
                statustext.Text = "Die vorherige Seite ist nun ausgewählt.";
            }
            else
            {
                statustext.Text = "Ohne Dokument kann keine vorherige Seite ausgewählt werden.";
            }
        }

        private void btnbefore_Click(object sender, EventArgs e)
        {
            vorherigeSeiteToolStripMenuItem_Click(sender, e);
        }

        private void folgendeSeiteToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (_documentID > 0)
            {
                // The upper bound is the number of thumbnails in listView1, which serves as the
                // page count. At the last page the counter does not move.
                if (_bildNr < listView1.Items.Count) { _bildNr++; }
                _gdpictureImaging.TiffSelectPage(_documentID, _bildNr);
                gdViewer1.DisplayPage(_bildNr);
                statustext.Text = "Die folgende Seite ist nun ausgewählt.";
            }
            else
            {
                statustext.Text = "Ohne Dokument kann keine folgende Seite ausgewählt werden.";
            }
        }

        private void btnNext_Click(object sender, EventArgs e)
        {
            folgendeSeiteToolStripMenuItem_Click(sender, e);
        }

        private void letzteSeiteToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (_documentID > 0)
            {
                // Jumps to the page numbered by the thumbnail count and makes it the current page.
                _gdpictureImaging.TiffSelectPage(_documentID, listView1.Items.Count);
                gdViewer1.DisplayPage(listView1.Items.Count);
                _bildNr = listView1.Items.Count;
                statustext.Text = "Die letzte Seite ist nun ausgewählt.";
            }
            else
            {
                statustext.Text = "Ohne Dokument kann keine letzte Seite ausgewählt werden.";
            }
        }

        private void btnLast_Click(object sender, EventArgs e)
        {
            letzteSeiteToolStripMenuItem_Click(sender, e);
        }

        /// <summary>
        /// Zooms the viewer in by one step. status starts as Aborted and is replaced by the
        /// viewer's result. On failure, that status name is appended to the message.
        /// </summary>
        private void vergroessernToolStripMenuItem_Click(object sender, EventArgs e)
        {
            GdPictureStatus status = GdPictureStatus.Aborted;
            status = gdViewer1.ZoomIN();
            if (status == GdPictureStatus.OK)
            {
                statustext.Text = "Das Bild wurde im Betrachter vergrößert. ";
            }
            else
            {
                statustext.Text = "Das Bild konnte im Betrachter nicht vergrößert werden. " + status.ToString();
            }
        }

        private void btnPlus_Click(object sender, EventArgs e)
        {
            vergroessernToolStripMenuItem_Click(sender, e);
        }

        private void verkleinernToolStripMenuItem_Click(object sender, EventArgs e)
        {
            GdPictureStatus status = GdPictureStatus.Aborted;
            status = gdViewer1.ZoomOUT();
            if (status == GdPictureStatus.OK)
            {
                statustext.Text = "Das Bild wurde im Betrachter verkleinert. ";
            }
            else
            {
                statustext.Text = "Das Bild konnte im Betrachter nicht verkleinert werden. " + status.ToString();
            }
        }

        private void btnMinus_Click(object sender, EventArgs e)
        {
            verkleinernToolStripMenuItem_Click(sender, e);
        }

        /// <summary>
        /// Fits the whole page into the viewer and reports the viewer's status in the same way as
        /// the zoom handlers.
        /// </summary>
        private void ganzeSeiteToolStripMenuItem_Click(object sender, EventArgs e)
        {
            GdPictureStatus status = GdPictureStatus.Aborted;
            status = gdViewer1.SetZoomFitViewer();
            if (status == GdPictureStatus.OK)
            {
                statustext.Text = "Der Betrachter wurde auf Wert 'Ansicht ganze Seite' gesetzt. ";
            }
            else
            {
                statustext.Text = "Wert 'Ansicht ganze Seite' konnte nicht gesetzt werden. " + status.ToString();
            }
        }

        private void btnPage_Click(object sender, EventArgs e)
        {
            ganzeSeiteToolStripMenuItem_Click(sender, e);
        }

        /// <summary>
        /// Sets the viewer to 100 percent zoom and reports the result.
        /// </summary>
        private void toolStripMenuItem2_Click(object sender, EventArgs e)
        {
            GdPictureStatus status = GdPictureStatus.Aborted;
            status = gdViewer1.SetZoom100();
            if (status == GdPictureStatus.OK)
            {
                statustext.Text = "Der Betrachter wurde auf Zoomwert 100% gesetzt. ";
            }
            else
            {
                statustext.Text = "Zoomwert 100% konnte nicht gesetzt werden. " + status.ToString();
            }
        }

        /// <summary>
        /// Rotates the loaded image, redraws the current page, and rebuilds all thumbnails so the
        /// thumbnail list shows the new orientation.
        /// </summary>
        private void drehen90NachRechtsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (_documentID > 0)
            {
                _gdpictureImaging.Rotate(_documentID, System.Drawing.RotateFlipType.Rotate90FlipNone);
                gdViewer1.DisplayPage(_bildNr);
                DisplayThumbnails(_documentID);
                statustext.Text = "Seite um 90 Grad nach rechts gedreht.";
            }
            else
            {
                statustext.Text = "Ohne Dokument kann keine Seite gedreht werden.";
            }
        }

        private void bnRotateRight90_Click(object sender, EventArgs e)
        {
            drehen90NachRechtsToolStripMenuItem_Click(sender, e);
        }

        private void btnRotate180_Click(object sender, EventArgs e)
        {
            drehen180ToolStripMenuItem_Click(sender, e);
        }

        /// <summary>
        /// Same steps as the 90-degree rotation, but turns the image by 180 degrees.
        /// </summary>
        private void drehen180ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (_documentID > 0)
            {
                _gdpictureImaging.Rotate(_documentID, System.Drawing.RotateFlipType.Rotate180FlipNone);
                gdViewer1.DisplayPage(_bildNr);
                DisplayThumbnails(_documentID);
                statustext.Text = "Seite um 180 Grad gedreht.";
            }
            else
            {
                statustext.Text = "Ohne Dokument kann keine Seite gedreht werden.";
            }
        }

        /// <summary>
        /// Only an exception from the availability call marks automatic rotation as unavailable;
        /// its return value is not used. The handler then reports whether automatic rotation is
        /// currently enabled. Nothing in this handler switches it on.
        /// </summary>
        private void automatischeRotationDesScannersNutzenToolStripMenuItem_Click(object sender, EventArgs e)
        {
            System.Boolean flag = true;
            try
            {
                _gdpictureImaging.TwainIsAutomaticRotationAvailable();
            }
            catch (Exception)
            {
                flag = false;
            }
            if (flag)
            {
                if (_gdpictureImaging.TwainIsAutomaticRotationEnabled())
                {
                    statustext.Text = "Automatische Rotation wurde für die Twainschnittstelle eingeschaltet.";
                }
                else
                {
                    statustext.Text = "Automatische Rotation konnte für die Twainschnittstelle nicht eingeschaltet werden.";
                }
            }
            else
            {
                statustext.Text = "Automatische Rotation ist für die Twainschnittstelle dieses Scanners nicht verfügbar.";
            }
        }

        private void btnUp_Click(object sender, EventArgs e)
        {
            verschiebenNachVornToolStripMenuItem_Click(sender, e);
        }

        private void btnDown_Click(object sender, EventArgs e)
        {
            verschiebenNachHintenToolStripMenuItem_Click(sender, e);
        }

        /// <summary>
        /// Swaps the current page with the one before it and follows the page with the selection.
        /// Example: on page 3, pages 3 and 2 are swapped, list item 2 is deselected, _bildNr
        /// becomes 2, and list item 1 is selected and focused.
        /// </summary>
        private void verschiebenNachVornToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (_documentID > 0)
            {
                if (_bildNr > 1)
                {
                    _gdpictureImaging.TiffSwapPages(_documentID, _bildNr, _bildNr - 1);
                    // The thumbnails are rebuilt before the selection changes, so the selection is
                    // applied to the new list.
                    DisplayThumbnails(_documentID);
                    // listView1 indices are zero-based while _bildNr is one-based, so page n is
                    // item n - 1.
                    listView1.Items[_bildNr - 1].Selected = false;
                    _bildNr--;
                    listView1.Items[_bildNr - 1].Selected = true;
                    listView1.Items[_bildNr - 1].Focused = true;
                    statustext.Text = "Die Seite wurde nach vorn verschoben.";
                }
                else
                {
                    statustext.Text = "Erste Seite kann nicht nach vorn verschoben werden.";
                }
            }
            else
            {
                statustext.Text = "Ohne Dokument kann keine Seite verschoben werden.";
            }
        }
        #endregion

        #endregion
    }
}

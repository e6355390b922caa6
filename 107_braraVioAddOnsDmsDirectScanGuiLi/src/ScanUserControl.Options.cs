/*
 * Menu and button handlers of the scan control that edit the open multi-page TIFF and choose the
 * output settings for new files. The page-move handler works on the document handle _documentID
 * and the 1-based page number _bildNr, and reports every outcome through statustext. The
 * JPEG-quality, TIFF-compression and PDF-compression pickers each store the chosen value in a
 * field and then repaint their whole menu group. The chosen item gets the radiobutton2 image and
 * every other item gets leer2, so each group behaves like a radio group. Two checkbox handlers
 * copy their Checked state into pS, calling Reload first and Save only when the value differs.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using GdPicture;
using Properties = braraVio.AddOns.Dms.DirectScan.GuiLibrary.Properties;
using MessageBox = System.Windows.Forms.MessageBox;

namespace braraVio.AddOns.Dms.DirectScan.GuiLibrary
{
    public partial class ScanUserControl : UserControl
    {
        #region FEATURE GdPicture.NET OCR ADD ON

        /// <summary>
        /// Readonly and initialised to true, so its value cannot change at run time.
        /// </summary>
        private static readonly bool GdPictureOcrLicensed = true;

        #endregion

        #region FEATURE Anzeige geladenes Dokument

        /// <summary>
        /// Verschiebt das markierte (selektierte) Bild im geöffeneten Dokument nach hinten
        /// </summary>
        private void verschiebenNachHintenToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // A _documentID greater than zero counts as a loaded document; zero or a negative
            // value leads to the "no document" message and nothing is changed.
            if (_documentID > 0)
            {
                // _bildNr is 1-based, as the Items[_bildNr - 1] lookups show, so the last page
                // fails this test. Example: with 3 pages and _bildNr 2, pages 2 and 3 are swapped
                // and the selection moves to item index 2 (page 3). With _bildNr 3, nothing is
                // swapped and only the status text changes.
                if (_bildNr < _gdpictureImaging.TiffGetPageCount(_documentID))
                {
                    // Swaps page _bildNr with the page after it, inside the TIFF held by
                    // _documentID.
                    _gdpictureImaging.TiffSwapPages(_documentID, _bildNr, _bildNr + 1);
                    // The thumbnails are redrawn before the selection is touched, so the selection
                    // changes below apply to the list as it stands after the swap.
                    DisplayThumbnails(_documentID);
                    // The old position is deselected before _bildNr advances, so the old thumbnail
                    // does not stay selected next to the new one.
                    listView1.Items[_bildNr - 1].Selected = false;
                    // The selected page number follows the moved image, so repeated clicks keep
                    // pushing the same image one step further towards the end.
                    _bildNr += 1;
                    listView1.Items[_bildNr - 1].Selected = true;
                    listView1.Items[_bildNr - 1].Focused = true;
                    statustext.Text = "Die Seite wurde nach hinten verschoben.";
                }
                else
                {
                    statustext.Text = "Letzte Seite kann nicht nach hinten verschoben werden.";
                }
            }
            else
            {
                statustext.Text = "Ohne Dokument kann keine Seite verschoben werden.";
            }
        }
        #endregion

        #region FEATURE Konvertieren ausgewähltes Bild im Dokument nach S/W

        /// <summary>
        /// Konvertiert ein ausgewähltes Bild aus einem Multi-Tiff geöffneten Dokument in SW
        /// </summary>
        private void btn2SW_Click(object sender, EventArgs e)
        {
            // Forwards to the menu handler, so the toolbar button and the menu entry share one
            // conversion path; sender and e are passed on unchanged.
            miInSWwandelnToolStrip_Click(sender, e);
        }
        #endregion

        #region FEATURE Konvertieren ausgewähltes Bild im Dokument nach Grau

        /// <summary>
        /// Konvertiert ein ausgewähltes Bild aus einem Multi-Tiff geöffneten Dokument in Grau
        /// </summary>
        private void btn2Grey_Click(object sender, EventArgs e)
        {
            // Forwards to the grey-conversion menu handler, so the button and the menu entry
            // cannot drift apart in behaviour.
            miInGrauWandelnToolStrip_Click(sender, e);
        }
        #endregion

        #region Setting UseEzTwain

        /// <summary>
        /// Reports the alternative TWAIN choice in statustext, then writes the menu item's Checked
        /// state into pS.UseEzTwain.
        /// </summary>
        private void mi_UseEzTwainScan_Click(object sender, EventArgs e)
        {
            // The text is chosen from Checked as it stands when this handler runs, and only
            // announces the choice for the next scan.
            if (mi_UseEzTwainScan.Checked)
                statustext.Text = "ab dem nächsten Scan wird das alternative Twain-Scan-Modul genutzt.";
            else
                statustext.Text = "ab dem nächsten Scan wird wieder das Standard-Twain-Scan-Modul genutzt.";
            // Reload is called before the comparison, and Save is called only when UseEzTwain
            // differs from the menu state, so a click that matches the current value never reaches
            // Save.
            pS.Reload();
            if (!pS.UseEzTwain.Equals(mi_UseEzTwainScan.Checked))
            {
                pS.UseEzTwain = mi_UseEzTwainScan.Checked;
                pS.Save();
            }
        }
        #endregion

        #region Setting GdPictureEinzugJaNein
        /// <summary>
        /// Copies the Checked state of miEinzugJa into pS.EinzugJa in the same Reload, compare,
        /// Save order as the TWAIN setting; unlike that handler, it writes no status text.
        /// </summary>
        private void miEinzugJa_Click(object sender, EventArgs e)
        {
            pS.Reload();
            if (!pS.EinzugJa.Equals(miEinzugJa.Checked))
            {
                pS.EinzugJa = miEinzugJa.Checked;
                pS.Save();
            }
        }
        #endregion

        #region FEATURE Setting of JPEG Compression Quality of New-File

        /// <summary>
        /// Stores pInt in _Quality and marks the matching item among the twenty entries from 5 to
        /// 100 in steps of 5; every other item gets Checked false and leer2. Example: pInt 35
        /// checks only mi_PictureComp35 and clears the other nineteen. A value off that grid, such
        /// as 37, is still stored but leaves all twenty items unchecked.
        /// </summary>
        private void interpretPicureCompValues(int pInt)
        {
            // _Quality is set before any menu work, so it changes even when no menu item matches
            // pInt.
            _Quality = pInt;
            // The blocks are independent ifs, not an else-if chain, so every item is visited and
            // at most one ends up checked.
            if (pInt == 100)
            {
                mi_PictureComp100.Checked = true;
                // Checked is set together with the image, so code that reads Checked sees the same
                // choice the images show.
                mi_PictureComp100.Image = Properties.Resources.radiobutton2;
            }
            else
            {
                mi_PictureComp100.Checked = false;
                mi_PictureComp100.Image = Properties.Resources.leer2;
            }
            if (pInt == 95)
            {
                mi_PictureComp95.Checked = true;
                mi_PictureComp95.Image = Properties.Resources.radiobutton2;
            }
            else
            {
                mi_PictureComp95.Checked = false;
                mi_PictureComp95.Image = Properties.Resources.leer2;
            }
            if (pInt == 90)
            {
                mi_PictureComp90.Checked = true;
                mi_PictureComp90.Image = Properties.Resources.radiobutton2;
            }
            else
            {
                mi_PictureComp90.Checked = false;
                mi_PictureComp90.Image = Properties.Resources.leer2;
            }
            if (pInt == 85)
            {
                mi_PictureComp85.Checked = true;
                mi_PictureComp85.Image = Properties.Resources.radiobutton2;
            }
            else
            {
                mi_PictureComp85.Checked = false;
                mi_PictureComp85.Image = Properties.Resources.leer2;
            }
            if (pInt == 80)
            {
                mi_PictureComp80.Checked = true;
                mi_PictureComp80.Image = Properties.Resources.radiobutton2;
            }
            else
            {
                mi_PictureComp80.Checked = false;
                mi_PictureComp80.Image = Properties.Resources.leer2;
            }
            if (pInt == 75)
            {
                mi_PictureComp75.Checked = true;
                mi_PictureComp75.Image = Properties.Resources.radiobutton2;
            }
            else
            {
                mi_PictureComp75.Checked = false;
                mi_PictureComp75.Image = Properties.Resources.leer2;
            }
            if (pInt == 70)
            {
                mi_PictureComp70.Checked = true;
                mi_PictureComp70.Image = Properties.Resources.radiobutton2;
            }
            else
            {
                mi_PictureComp70.Checked = false;
                mi_PictureComp70.Image = Properties.Resources.leer2;
            }
            if (pInt == 65)
            {
                mi_PictureComp65.Checked = true;
                mi_PictureComp65.Image = Properties.Resources.radiobutton2;
            }
            else
            {
                mi_PictureComp65.Checked = false;
                mi_PictureComp65.Image = Properties.Resources.leer2;
            }
            if (pInt == 60)
            {
                mi_PictureComp60.Checked = true;
                mi_PictureComp60.Image = Properties.Resources.radiobutton2;
            }
            else
            {
                mi_PictureComp60.Checked = false;
                mi_PictureComp60.Image = Properties.Resources.leer2;
            }
            if (pInt == 55)
            {
                mi_PictureComp55.Checked = true;
                mi_PictureComp55.Image = Properties.Resources.radiobutton2;
            }
            else
            {
                mi_PictureComp55.Checked = false;
                mi_PictureComp55.Image = Properties.Resources.leer2;
            }
            if (pInt == 50)
            {
                mi_PictureComp50.Checked = true;
                mi_PictureComp50.Image = Properties.Resources.radiobutton2;
            }
            else
            {
                mi_PictureComp50.Checked = false;
                mi_PictureComp50.Image = Properties.Resources.leer2;
            }
            if (pInt == 45)
            {
                mi_PictureComp45.Checked = true;
                mi_PictureComp45.Image = Properties.Resources.radiobutton2;
            }
            else
            {
                mi_PictureComp45.Checked = false;
                mi_PictureComp45.Image = Properties.Resources.leer2;
            }
            if (pInt == 40)
            {
                mi_PictureComp40.Checked = true;
                mi_PictureComp40.Image = Properties.Resources.radiobutton2;
            }
            else
            {
                mi_PictureComp40.Checked = false;
                mi_PictureComp40.Image = Properties.Resources.leer2;
            }
            if (pInt == 35)
            {
                mi_PictureComp35.Checked = true;
                mi_PictureComp35.Image = Properties.Resources.radiobutton2;
            }
            else
            {
                mi_PictureComp35.Checked = false;
                mi_PictureComp35.Image = Properties.Resources.leer2;
            }
            if (pInt == 30)
            {
                mi_PictureComp30.Checked = true;
                mi_PictureComp30.Image = Properties.Resources.radiobutton2;
            }
            else
            {
                mi_PictureComp30.Checked = false;
                mi_PictureComp30.Image = Properties.Resources.leer2;
            }
            if (pInt == 25)
            {
                mi_PictureComp25.Checked = true;
                mi_PictureComp25.Image = Properties.Resources.radiobutton2;
            }
            else
            {
                mi_PictureComp25.Checked = false;
                mi_PictureComp25.Image = Properties.Resources.leer2;
            }
            if (pInt == 20)
            {
                mi_PictureComp20.Checked = true;
                mi_PictureComp20.Image = Properties.Resources.radiobutton2;
            }
            else
            {
                mi_PictureComp20.Checked = false;
                mi_PictureComp20.Image = Properties.Resources.leer2;
            }
            if (pInt == 15)
            {
                mi_PictureComp15.Checked = true;
                mi_PictureComp15.Image = Properties.Resources.radiobutton2;
            }
            else
            {
                mi_PictureComp15.Checked = false;
                mi_PictureComp15.Image = Properties.Resources.leer2;
            }
            if (pInt == 10)
            {
                mi_PictureComp10.Checked = true;
                mi_PictureComp10.Image = Properties.Resources.radiobutton2;
            }
            else
            {
                mi_PictureComp10.Checked = false;
                mi_PictureComp10.Image = Properties.Resources.leer2;
            }
            // 5 is the lowest step, so zero or a negative value leaves every item cleared.
            if (pInt == 5)
            {
                mi_PictureComp5.Checked = true;
                mi_PictureComp5.Image = Properties.Resources.radiobutton2;
            }
            else
            {
                mi_PictureComp5.Checked = false;
                mi_PictureComp5.Image = Properties.Resources.leer2;
            }
        }

        #endregion

        #region FEATURE Setting of Documentformat of New-File

        /// <summary>
        /// Repaints the seven output-format items from the text of cboTyp item index, comparing it
        /// with _tif, _jpg, _png, _pdf, _pdfa, _pdft and _pdfta. Only the item whose constant
        /// equals that text gets radiobutton2; if the text matches none of them, all seven show
        /// leer2. An index outside cboTyp.Items throws ArgumentOutOfRangeException before any image
        /// changes.
        /// </summary>
        private void SetTypImage2Leer2(int index)
        {
            // tif
            if (cboTyp.Items[index].ToString() == _tif) tIFFToolStripMenuItem.Image = Properties.Resources.radiobutton2; 
            else tIFFToolStripMenuItem.Image = Properties.Resources.leer2;
            // jpg
            if (cboTyp.Items[index].ToString() == _jpg) jPGToolStripMenuItem.Image = Properties.Resources.radiobutton2; 
            else jPGToolStripMenuItem.Image = Properties.Resources.leer2;

            // png
            if (cboTyp.Items[index].ToString() == _png) pNGToolStripMenuItem.Image = Properties.Resources.radiobutton2; 
            else pNGToolStripMenuItem.Image = Properties.Resources.leer2;

            // pdf
            if (cboTyp.Items[index].ToString() == _pdf) pDFBildToolStripMenuItem.Image = Properties.Resources.radiobutton2; 
            else pDFBildToolStripMenuItem.Image = Properties.Resources.leer2;

            // pdfa
            if (cboTyp.Items[index].ToString() == _pdfa) pDFANurBilderToolStripMenuItem.Image = Properties.Resources.radiobutton2; 
            else pDFANurBilderToolStripMenuItem.Image = Properties.Resources.leer2;

            // pdft
            if (cboTyp.Items[index].ToString() == _pdft) pDFMitToolStripMenuItem.Image = Properties.Resources.radiobutton2; 
            else pDFMitToolStripMenuItem.Image = Properties.Resources.leer2;

            // pdfta
            if (cboTyp.Items[index].ToString() == _pdfta) textUndBildPDFAToolStripMenuItem.Image = Properties.Resources.radiobutton2; 
            else textUndBildPDFAToolStripMenuItem.Image = Properties.Resources.leer2;
        }
        #endregion
        #region FEATURE Setting of JPEG Compression Quality of New-File

        /// <summary>
        /// Each quality handler passes its own fixed step to interpretPicureCompValues, which both
        /// stores the value and repaints the whole group.
        /// </summary>
        private void mi_PictureComp5_Click(object sender, EventArgs e)
        {
            interpretPicureCompValues(5);
        }

        private void mi_PictureComp10_Click(object sender, EventArgs e)
        {
            interpretPicureCompValues(10);
        }

        private void mi_PictureComp15_Click(object sender, EventArgs e)
        {
            interpretPicureCompValues(15);
        }

        private void mi_PictureComp20_Click(object sender, EventArgs e)
        {
            interpretPicureCompValues(20);
        }

        private void mi_PictureComp25_Click(object sender, EventArgs e)
        {
            interpretPicureCompValues(25);
        }

        private void mi_PictureComp30_Click(object sender, EventArgs e)
        {
            interpretPicureCompValues(30);
        }

        private void mi_PictureComp35_Click(object sender, EventArgs e)
        {
            interpretPicureCompValues(35);
        }

        private void mi_PictureComp40_Click(object sender, EventArgs e)
        {
            interpretPicureCompValues(40);
        }

        private void mi_PictureComp45_Click(object sender, EventArgs e)
        {
            interpretPicureCompValues(45);
        }

        private void mi_PictureComp50_Click(object sender, EventArgs e)
        {
            interpretPicureCompValues(50);
        }

        private void mi_PictureComp55_Click(object sender, EventArgs e)
        {
            interpretPicureCompValues(55);
        }

        private void mi_PictureComp60_Click(object sender, EventArgs e)
        {
            interpretPicureCompValues(60);
        }

        private void mi_PictureComp65_Click(object sender, EventArgs e)
        {
            interpretPicureCompValues(65);
        }

        private void mi_PictureComp70_Click(object sender, EventArgs e)
        {
            interpretPicureCompValues(70);
        }

        private void mi_PictureComp75_Click(object sender, EventArgs e)
        {
            interpretPicureCompValues(75);
        }

        private void mi_PictureComp80_Click(object sender, EventArgs e)
        {
            interpretPicureCompValues(80);
        }

        private void mi_PictureComp85_Click(object sender, EventArgs e)
        {
            interpretPicureCompValues(85);
        }

        private void mi_PictureComp90_Click(object sender, EventArgs e)
        {
            interpretPicureCompValues(90);
        }

        private void mi_PictureComp95_Click(object sender, EventArgs e)
        {
            interpretPicureCompValues(95);
        }

        /// <summary>
        /// 100 is the top of the scale; the handlers only pass multiples of 5 from 5 to 100, so a
        /// click always marks exactly one item.
        /// </summary>
        private void mi_PictureComp100_Click(object sender, EventArgs e)
        {
            interpretPicureCompValues(100);
        }
        #endregion

        #region FEATURE Setting of TIFF Compression of New-File

        /// <summary>
        /// Marks menu item pindex (0 to 13) with radiobutton2 and gives the other thirteen leer2;
        /// an index outside 0 to 13 clears all fourteen. The index only chooses which item is
        /// marked; the compression value itself is stored by the calling handler. Example: pindex 6
        /// marks only lZWverlustfreiToolStripMenuItem.
        /// </summary>
        private void SetTiffCompressionMI2Leer2(int pindex)
        {
            if (pindex == 0)
                keineKompressionToolStripMenuItem.Image = Properties.Resources.radiobutton2;
            else
                keineKompressionToolStripMenuItem.Image = Properties.Resources.leer2;
            if (pindex == 1)
                autoToolStripMenuItem.Image = Properties.Resources.radiobutton2;
            else
                autoToolStripMenuItem.Image = Properties.Resources.leer2;
            if (pindex == 2)
                faxToolStripMenuItem.Image = Properties.Resources.radiobutton2;
            else
                faxToolStripMenuItem.Image = Properties.Resources.leer2;
            if (pindex == 3)
                faxCITTToolStripMenuItem.Image = Properties.Resources.radiobutton2;
            else
                faxCITTToolStripMenuItem.Image = Properties.Resources.leer2;
            if (pindex == 4)
                faxCITTG4ToolStripMenuItem.Image = Properties.Resources.radiobutton2;
            else
                faxCITTG4ToolStripMenuItem.Image = Properties.Resources.leer2;
            if (pindex == 5)
                faxCCITTRLEWToolStripMenuItem.Image = Properties.Resources.radiobutton2;
            else
                faxCCITTRLEWToolStripMenuItem.Image = Properties.Resources.leer2;
            if (pindex == 6)
                lZWverlustfreiToolStripMenuItem.Image = Properties.Resources.radiobutton2;
            else
                lZWverlustfreiToolStripMenuItem.Image = Properties.Resources.leer2;
            if (pindex == 7)
                oJPEGV60ToolStripMenuItem.Image = Properties.Resources.radiobutton2;
            else
                oJPEGV60ToolStripMenuItem.Image = Properties.Resources.leer2;
            if (pindex == 8)
                jPEGStandardToolStripMenuItem.Image = Properties.Resources.radiobutton2;
            else
                jPEGStandardToolStripMenuItem.Image = Properties.Resources.leer2;
            if (pindex == 9)
                adobeDeflateToolStripMenuItem.Image = Properties.Resources.radiobutton2;
            else
                adobeDeflateToolStripMenuItem.Image = Properties.Resources.leer2;
            if (pindex == 10)
                nextToolStripMenuItem.Image = Properties.Resources.radiobutton2;
            else
                nextToolStripMenuItem.Image = Properties.Resources.leer2;
            if (pindex == 11)
                packBitsToolStripMenuItem.Image = Properties.Resources.radiobutton2;
            else
                packBitsToolStripMenuItem.Image = Properties.Resources.leer2;
            if (pindex == 12)
                thunderScanToolStripMenuItem.Image = Properties.Resources.radiobutton2;
            else
                thunderScanToolStripMenuItem.Image = Properties.Resources.leer2;
            // 13 is the last entry and the highest index that marks any item.
            if (pindex == 13)
                rleToolStripMenuItem.Image = Properties.Resources.radiobutton2;
            else
                rleToolStripMenuItem.Image = Properties.Resources.leer2;
        }

        /// <summary>
        /// Each TIFF handler sets _tiffCompression first and then repaints the menu with its own
        /// fixed index, so the field is updated even if repainting fails.
        /// </summary>
        private void keineKompressionToolStripMenuItem_Click(object sender, EventArgs e)
        {
            _tiffCompression = TiffCompression.TiffCompressionNONE;
            SetTiffCompressionMI2Leer2(0);
        }

        private void autoToolStripMenuItem_Click(object sender, EventArgs e)
        {
            _tiffCompression = TiffCompression.TiffCompressionJPEG;
            SetTiffCompressionMI2Leer2(1);
        }

        private void faxToolStripMenuItem_Click(object sender, EventArgs e)
        {
            _tiffCompression = TiffCompression.TiffCompressionCCITTRLEW;
            SetTiffCompressionMI2Leer2(2);
        }

        private void faxCITTToolStripMenuItem_Click(object sender, EventArgs e)
        {
            _tiffCompression = TiffCompression.TiffCompressionCCITT3;
            SetTiffCompressionMI2Leer2(3);
        }

        private void faxCITTG4ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            _tiffCompression = TiffCompression.TiffCompressionCCITT4;
            SetTiffCompressionMI2Leer2(4);
        }

        private void faxCCITTRLEWToolStripMenuItem_Click(object sender, EventArgs e)
        {
            _tiffCompression = TiffCompression.TiffCompressionCCITTRLEW;
            SetTiffCompressionMI2Leer2(5);
        }

        private void lZWverlustfreiToolStripMenuItem_Click(object sender, EventArgs e)
        {
            _tiffCompression = TiffCompression.TiffCompressionLZW;
            SetTiffCompressionMI2Leer2(6);
        }

        private void oJPEGV60ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            _tiffCompression = TiffCompression.TiffCompressionOJPEG;
            SetTiffCompressionMI2Leer2(7);
        }

        private void jPEGStandardToolStripMenuItem_Click(object sender, EventArgs e)
        {
            _tiffCompression = TiffCompression.TiffCompressionJPEG;
            SetTiffCompressionMI2Leer2(8);
        }

        private void adobeDeflateToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Index 9 marks the Deflate entry.
            _tiffCompression = TiffCompression.TiffCompressionADOBE_DEFLATE;
            SetTiffCompressionMI2Leer2(9);
        }

        private void nextToolStripMenuItem_Click(object sender, EventArgs e)
        {
            _tiffCompression = TiffCompression.TiffCompressionNEXT;
            SetTiffCompressionMI2Leer2(10);
        }

        private void packBitsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            _tiffCompression = TiffCompression.TiffCompressionPACKBITS;
            SetTiffCompressionMI2Leer2(11);
        }

        private void thunderScanToolStripMenuItem_Click(object sender, EventArgs e)
        {
            _tiffCompression = TiffCompression.TiffCompressionTHUNDERSCAN;
            SetTiffCompressionMI2Leer2(12);
        }

        private void rleToolStripMenuItem_Click(object sender, EventArgs e)
        {
            _tiffCompression = TiffCompression.TiffCompressionRLE;
            SetTiffCompressionMI2Leer2(13);
        }

        #endregion

        #region FEATURE Setting of PDF Compression of New-File

        /// <summary>
        /// Stores pPdfCompression in _PDFCompression and marks one of five items: 99 for standard,
        /// 0 for none, 1 for Flate, 2 for CCITT4 and 3 for JPEG. Any other value is still stored
        /// but leaves all five items with leer2. Example: 2 marks only mi_PdfKompCCITT4.
        /// </summary>
        private int SetPDFCompression(int pPdfCompression)
        {
            _PDFCompression = pPdfCompression;
            // standard
            if (pPdfCompression == 99)
                mi_PdfKompStandard.Image = Properties.Resources.radiobutton2;
            else
                mi_PdfKompStandard.Image = Properties.Resources.leer2;
            // keine
            if (pPdfCompression == 0)
                mi_PdfKompKeine.Image = Properties.Resources.radiobutton2;
            else
                mi_PdfKompKeine.Image = Properties.Resources.leer2;
            // flate
            if (pPdfCompression == 1)
                mi_PdfKompFlate.Image = Properties.Resources.radiobutton2;
            else
                mi_PdfKompFlate.Image = Properties.Resources.leer2;
            // ccitt4
            if (pPdfCompression == 2)
                mi_PdfKompCCITT4.Image = Properties.Resources.radiobutton2;
            else
                mi_PdfKompCCITT4.Image = Properties.Resources.leer2;
            // jpeg
            if (pPdfCompression == 3)
                mi_PdfKompJPEG.Image = Properties.Resources.radiobutton2;
            else
                mi_PdfKompJPEG.Image = Properties.Resources.leer2;

            return _PdfCompression;
        }

        /// <summary>
        /// Each PDF handler passes its code (99 for the standard entry) and assigns the method's
        /// return value to _PdfCompression.
        /// </summary>
        private void mi_PdfKompStandard_Click(object sender, EventArgs e)
        {
            _PdfCompression = SetPDFCompression(99);
        }

        private void mi_PdfKompKeine_Click(object sender, EventArgs e)
        {
            _PdfCompression = SetPDFCompression(0);
        }

        private void mi_PdfKompFlate_Click(object sender, EventArgs e)
        {
            _PdfCompression = SetPDFCompression(1);
        }

        private void mi_PdfKompCCITT4_Click(object sender, EventArgs e)
        {
            _PdfCompression = SetPDFCompression(2);
        }

        private void mi_PdfKompJPEG_Click(object sender, EventArgs e)
        {
            _PdfCompression = SetPDFCompression(3);
        }

        #endregion

        private delegate void dlgStatusText(string message);


    }//class
}//nspace

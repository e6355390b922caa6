/*
 * Declares the state of a Windows Forms user control for scanning and handling document images. It
 * holds fixed strings for storage formats and library license values, the menu, toolbar, viewer,
 * list and status widgets, a public event, a public field of its own type, and the component
 * container. The widget fields only hold references and start as null until assigned. Disposal
 * runs through Dispose(bool), which releases the component container when there is one and then
 * always passes on to UserControl, so the control's own handle and child controls are released
 * too.
 */
using System;
using System.ComponentModel;
using GdPicture;
using System.Windows.Forms;
using Object = System.Object;

namespace braraVio.AddOns.Dms.DirectScan.GuiLibrary
{
	public partial class ScanUserControl : UserControl
    {
        #region Class attributes

        /// <summary>
        /// Both license values are private constants, so the compiler inlines their text wherever
        /// they are used inside this class; changing either one requires a rebuild, not a
        /// configuration change.
        /// </summary>
        private const string GdPictureLicenseNumber = "GDPICTURE_LICENSE_KEY";
        private const string GdPictureOcrLicenseNumber = "GDPICTURE_OCR_LICENSE_KEY";
        /// <summary>
        /// As compile-time constants, these format labels are valid in switch case labels and
        /// attribute arguments. Any text that must equal one of them, such as an entry shown to the
        /// user, has to match character for character, including spaces and the '/' and '+' signs.
        /// </summary>
        private const string _tif = "TIFF";
        private const string _jpg = "JPG";
        private const string _png = "PNG";
        /// <summary>
        /// The four PDF labels form two pairs, each base label with a '/A' variant. Ordinal
        /// equality treats 'Bild-PDF' and 'Bild-PDF/A' as different, but a StartsWith test on the
        /// shorter label also matches the longer one, so prefix checks must test the longer label
        /// first.
        /// </summary>
        private const string _pdf = "Bild-PDF";
        private const string _pdfa = "Bild-PDF/A";
        private const string _pdft = "Text+Bild-PDF";
        private const string _pdfta = "Text+Bild-PDF/A";
        /// <summary>
        /// _non is a single space, not an empty string. string.IsNullOrEmpty returns false for it
        /// while string.IsNullOrWhiteSpace returns true, and it compares unequal to string.Empty.
        /// </summary>
        private const string _non = " ";

        #endregion Class attributes

        /// <summary> 
        /// Erforderliche Designervariable.
        /// </summary>
        private System.Windows.Forms.MenuStrip menuStrip1;
        /// <summary>
        /// miEigenschaftenToolStrip is declared apart from the main block below. Field order has no
        /// effect on layout, which depends only on the order in which items are added to their
        /// owning strips and menus.
        /// </summary>
        private System.Windows.Forms.ToolStripMenuItem miEigenschaftenToolStrip;
        
        /// <summary>
        /// gdViewer1 comes from the GdPicture library and is the only third-party widget here;
        /// every other widget field is a System.Windows.Forms type.
        /// </summary>
        private GdPicture.GdViewer gdViewer1;
        private System.Windows.Forms.ListView listView1;
        /// <summary>
        /// An ImageList stores images by index or key. A ListView shows them only after the list is
        /// assigned to its LargeImageList or SmallImageList property, and these declarations do not
        /// do that themselves.
        /// </summary>
        private System.Windows.Forms.ImageList imageList1;
        /// <summary>
        /// statustext is a TextBox, so the user can select its text and can edit it unless ReadOnly
        /// is set; clearing it means setting Text to an empty string.
        /// </summary>
        private System.Windows.Forms.TextBox statustext;
        /// <summary>
        /// A ToolStripContainer provides four edge panels that can host tool strips, plus a central
        /// content panel for other controls.
        /// </summary>
        private System.Windows.Forms.ToolStripContainer toolStripContainer1;
        private System.Windows.Forms.ToolStrip toolStrip1;
        /// <summary>
        /// Toolbar buttons such as btnScan and menu items such as miScanToolStrip are separate
        /// objects, each with its own Click event. An action offered in both places needs a handler
        /// attached to both, and enabling or disabling it means updating both.
        /// </summary>
        private System.Windows.Forms.ToolStripButton btnScan;
        private System.Windows.Forms.ToolStripButton btnAblage;
        private System.Windows.Forms.ToolStripMenuItem mi_MenuToolStrip;
        private System.Windows.Forms.ToolStripMenuItem mi_AblageToolStrip;
        private System.Windows.Forms.ToolStripMenuItem miInfo;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
        private System.Windows.Forms.ToolStripButton btnSource;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator4;
        private System.Windows.Forms.ToolStripButton btnOpen;
        private System.Windows.Forms.ToolStripButton btnAutodrew;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator5;
        private System.Windows.Forms.ToolStripMenuItem miOeffnenToolStrip;
        private System.Windows.Forms.ToolStripMenuItem miScanToolStrip;
        private System.Windows.Forms.ToolStripMenuItem miSpeichernUnterToolStrip;
        private System.Windows.Forms.ToolStripMenuItem miAblage;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator7;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator6;
        private System.Windows.Forms.ToolStripMenuItem miDateiSpeichernUnterToolStrip;
        private System.Windows.Forms.ToolStripMenuItem miGetDirToolStrip;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator9;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator11;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator12;
        private System.Windows.Forms.ToolStripMenuItem miGetDir1ToolStrip;
        /// <summary>
        /// cboTyp is a ToolStripComboBox. Its SelectedIndex is -1 and SelectedItem is null while
        /// nothing is selected, so code that reads a format from it must handle that case.
        /// </summary>
        private System.Windows.Forms.ToolStripComboBox cboTyp;
        private System.Windows.Forms.ToolStripMenuItem miPDFA;
        private System.Windows.Forms.ToolStripMenuItem miText;
        private System.Windows.Forms.ToolStripButton btnPDFA;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator17;
        private System.Windows.Forms.ToolStripButton btnText;
        private System.Windows.Forms.ToolStripMenuItem miBeenden;
        private System.Windows.Forms.ToolStripButton btnDelActPage;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator19;
        private System.Windows.Forms.ToolStripMenuItem miDelActPage;
        private System.Windows.Forms.ToolStripMenuItem geraderückenToolStripMenuItem;
        private System.Windows.Forms.ToolStripButton btnShowTwainPreScanOptions;
        private System.Windows.Forms.ToolStripMenuItem beimNächstenScanToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem miSelectTwainToolStrip;
        /// <summary>
        /// The seven items from tIFFToolStripMenuItem to textUndBildPDFAToolStripMenuItem match the
        /// seven non-blank format labels in number.
        /// </summary>
        private System.Windows.Forms.ToolStripMenuItem speicherformatToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem tIFFToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem jPGToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem pNGToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem pDFBildToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem pDFANurBilderToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem pDFMitToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem textUndBildPDFAToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem ansichtToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem dokumentToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem seiteToolStripMenuItem;
        /// <summary>
        /// A second set of seven format items follows, one per non-blank label. These are separate
        /// objects from the first set, so their Checked states are kept apart and must be
        /// synchronized explicitly if both sets should show the same choice.
        /// </summary>
        private System.Windows.Forms.ToolStripMenuItem ablageformatToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem tIFFToolStripMenuItem1;
        private System.Windows.Forms.ToolStripMenuItem jPGToolStripMenuItem1;
        private System.Windows.Forms.ToolStripMenuItem pNGToolStripMenuItem1;
        private System.Windows.Forms.ToolStripMenuItem bildPDFToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem bildPDFAToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem textUndBildPdfToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem textUndBildPDFAToolStripMenuItem1;
        private System.Windows.Forms.ToolStripMenuItem miBeidseitigScannenToolStrip;
        private System.Windows.Forms.ToolStripMenuItem miMehrSeitenScantoolStrip;
        private System.Windows.Forms.ToolStripMenuItem miMehrereScannsInEinDokumentToolStrip;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator8;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator10;
        private System.Windows.Forms.ToolStripMenuItem miScanSwToolStrip;
        private System.Windows.Forms.ToolStripMenuItem miScanGrauToolStrip;
        private System.Windows.Forms.ToolStripMenuItem miScanFarbig2ToolStrip;
        private System.Windows.Forms.ToolStripMenuItem miBildUm90GradDrehenToolStrip;
        private System.Windows.Forms.ToolStripMenuItem miBildUm180GradDrehenToolStrip;
        private System.Windows.Forms.ToolStripMenuItem miAutomatischRauschenEntfernenToolStrip;
        private System.Windows.Forms.ToolStripMenuItem miAutomatischSchwarzeRaenderEntfernenToolStrip;
        private System.Windows.Forms.ToolStripMenuItem miAutomatischDenKontrastAnpassenToolStrip;
        private System.Windows.Forms.ToolStripMenuItem miAutomatischeAnpassungDerGroesseToolStrip;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator13;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator18;
        private System.Windows.Forms.ToolStripMenuItem miAutomatischGeraderueckenToolStrip;
        private System.Windows.Forms.ToolStripMenuItem miInGrauWandelnToolStrip;
        private System.Windows.Forms.ToolStripMenuItem miInSWwandelnToolStrip;
        private System.Windows.Forms.ToolStripMenuItem ersteSeiteToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem vorherigeSeiteToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem folgendeSeiteToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem letzteSeiteToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripMenuItem vergroessernToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem verkleinernToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem ganzeSeiteToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem2;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripMenuItem drehen90NachRechtsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem drehen180ToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator14;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator16;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator21;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator20;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator15;
        private System.Windows.Forms.ToolStripMenuItem automatischeRotationDesScannersNutzenToolStripMenuItem;
        private System.Windows.Forms.ToolStripButton btnFirst;
        private System.Windows.Forms.ToolStripButton btnbefore;
        private System.Windows.Forms.ToolStripButton btnNext;
        private System.Windows.Forms.ToolStripButton btnLast;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator22;
        private System.Windows.Forms.ToolStripButton btnPlus;
        private System.Windows.Forms.ToolStripButton btnMinus;
        private System.Windows.Forms.ToolStripButton btnPage;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator23;
        private System.Windows.Forms.ToolStripButton btnUp;
        private System.Windows.Forms.ToolStripButton btnDown;
        /// <summary>
        /// btn90Right and bnRotateRight90 are two distinct button fields; setting Enabled, Visible
        /// or Checked on one has no effect on the other.
        /// </summary>
        private System.Windows.Forms.ToolStripButton btn90Right;
        private System.Windows.Forms.ToolStripButton bnRotateRight90;
        private System.Windows.Forms.ToolStripButton btnRotate180;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator24;
        private System.Windows.Forms.ToolStripMenuItem verschiebenNachVornToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem verschiebenNachHintenToolStripMenuItem;
        private System.Windows.Forms.ToolStripButton btn2SW;
        private System.Windows.Forms.ToolStripButton btn2Grey;
        private System.Windows.Forms.ToolStripMenuItem _miShowPreScanWindowStrip;
        private System.Windows.Forms.ToolStripMenuItem miScanFarbig1ToolStrip;
        private System.Windows.Forms.ToolStripMenuItem mi_UseEzTwainScan;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator25;
        private System.Windows.Forms.ToolStripMenuItem miEinzugJa;
        /// <summary>
        /// btnAblageSplit is a ToolStripSplitButton. Clicking its main part raises ButtonClick,
        /// while its arrow opens the drop-down that holds further items such as
        /// internToolStripMenuItem and externToolStripMenuItem.
        /// </summary>
        private System.Windows.Forms.ToolStripSplitButton btnAblageSplit;
        private System.Windows.Forms.ToolStripMenuItem internToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem externToolStripMenuItem;
        /// <summary>
        /// WinForms does not make sibling ToolStripMenuItems mutually exclusive. Keeping exactly
        /// one compression choice checked requires clearing the Checked state of the other items
        /// whenever one is picked.
        /// </summary>
        private System.Windows.Forms.ToolStripMenuItem bildKomprimierungsrateToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem tIFFToolStripMenuItem2;
        private System.Windows.Forms.ToolStripMenuItem jPGToolStripMenuItem2;
        /// <summary>
        /// These twenty quality items are named from 100 down to 5 in steps of five, so (100 - 5) /
        /// 5 + 1 = 20. No item carries 0, and any number parsed from a name falls between 5 and
        /// 100.
        /// </summary>
        private System.Windows.Forms.ToolStripMenuItem mi_PictureComp100;
        private System.Windows.Forms.ToolStripMenuItem mi_PictureComp95;
        private System.Windows.Forms.ToolStripMenuItem mi_PictureComp90;
        private System.Windows.Forms.ToolStripMenuItem mi_PictureComp85;
        private System.Windows.Forms.ToolStripMenuItem mi_PictureComp80;
        private System.Windows.Forms.ToolStripMenuItem mi_PictureComp75;
        private System.Windows.Forms.ToolStripMenuItem mi_PictureComp70;
        private System.Windows.Forms.ToolStripMenuItem mi_PictureComp65;
        private System.Windows.Forms.ToolStripMenuItem mi_PictureComp60;
        private System.Windows.Forms.ToolStripMenuItem mi_PictureComp55;
        private System.Windows.Forms.ToolStripMenuItem mi_PictureComp50;
        private System.Windows.Forms.ToolStripMenuItem mi_PictureComp45;
        private System.Windows.Forms.ToolStripMenuItem mi_PictureComp40;
        private System.Windows.Forms.ToolStripMenuItem mi_PictureComp35;
        private System.Windows.Forms.ToolStripMenuItem mi_PictureComp30;
        private System.Windows.Forms.ToolStripMenuItem mi_PictureComp25;
        private System.Windows.Forms.ToolStripMenuItem mi_PictureComp20;
        private System.Windows.Forms.ToolStripMenuItem mi_PictureComp15;
        private System.Windows.Forms.ToolStripMenuItem mi_PictureComp10;
        private System.Windows.Forms.ToolStripMenuItem mi_PictureComp5;
        /// <summary>
        /// This item and the ones below it through rleToolStripMenuItem make fourteen separate
        /// compression entries. Like the quality items, they only hold a Checked state, and that
        /// state must be kept exclusive in code.
        /// </summary>
        private System.Windows.Forms.ToolStripMenuItem keineKompressionToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem autoToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem faxToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem faxCITTToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem faxCITTG4ToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem faxCCITTRLEWToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem lZWverlustfreiToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem oJPEGV60ToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem jPEGStandardToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem adobeDeflateToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem nextToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem packBitsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem thunderScanToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem rleToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator26;
        private System.Windows.Forms.ToolStripMenuItem pDFInhalteToolStripMenuItem;
        /// <summary>
        /// The five PDF compression items, from mi_PdfKompStandard to mi_PdfKompJPEG, form their
        /// own group, separate from both the quality and the compression entries above.
        /// </summary>
        private System.Windows.Forms.ToolStripMenuItem mi_PdfKompStandard;
        private System.Windows.Forms.ToolStripMenuItem mi_PdfKompKeine;
        private System.Windows.Forms.ToolStripMenuItem mi_PdfKompFlate;
        private System.Windows.Forms.ToolStripMenuItem mi_PdfKompCCITT4;
        private System.Windows.Forms.ToolStripMenuItem mi_PdfKompJPEG;

        #region Events

        /// <summary>
        /// This is a field-like event, so it is null while no handler is attached, and raising it
        /// needs a null check such as ShowPdfWarningInformer?.Invoke(this, EventArgs.Empty).
        /// Handlers run synchronously on the raising thread, in the order they were attached.
        /// </summary>
        public event EventHandler<EventArgs> ShowPdfWarningInformer;

        #endregion Events


        /// <summary>
        /// _this is public, typed as this class and has no initializer, so it is null until
        /// assigned. Any object that stores the reference keeps the control reachable by the
        /// garbage collector, even after disposal.
        /// </summary>
        public ScanUserControl _this;

        /// <summary>
        /// Erforderliche Designervariable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing)
        {
            // disposing is true on the Dispose() path and false on the finalizer path, and only
            // the first may touch other managed objects. The null check covers the case where no
            // component container was ever created.
            if (disposing && (components != null))
            {
                // Disposing the container disposes each component added to it. Widgets that were
                // never added to components are not reached by this call.
                components.Dispose();
            }
            // The base call runs on both paths and comes after the container is released, so
            // UserControl frees its window handle and disposes the controls in its Controls
            // collection; leaving it out would keep those resources alive.
            base.Dispose(disposing);
        }
    }
}

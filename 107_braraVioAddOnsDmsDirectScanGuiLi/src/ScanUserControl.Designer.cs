namespace braraVio.AddOns.Dms.DirectScan.GuiLibrary
{
    /// <summary> Scan Dialog.
    /// </summary>
    public partial class ScanUserControl : System.Windows.Forms.UserControl
    {
        #region Windows Form Designer generated code
        private void  InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ScanUserControl));
            this.components = new System.ComponentModel.Container();
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.mi_MenuToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.miOeffnenToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator7 = new System.Windows.Forms.ToolStripSeparator();
            this.miScanToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator19 = new System.Windows.Forms.ToolStripSeparator();
            this.miBeenden = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator6 = new System.Windows.Forms.ToolStripSeparator();
            this.speicherformatToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.pDFBildToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.pDFANurBilderToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.pDFMitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.textUndBildPDFAToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.tIFFToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.jPGToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.pNGToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.miGetDir1ToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.miSpeichernUnterToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.miAblage = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator26 = new System.Windows.Forms.ToolStripSeparator();
            this.mi_AblageToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.dokumentToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.miPDFA = new System.Windows.Forms.ToolStripMenuItem();
            this.miText = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator9 = new System.Windows.Forms.ToolStripSeparator();
            this.seiteToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.drehen90NachRechtsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.drehen180ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator14 = new System.Windows.Forms.ToolStripSeparator();
            this.miInSWwandelnToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.miInGrauWandelnToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator16 = new System.Windows.Forms.ToolStripSeparator();
            this.verschiebenNachVornToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.verschiebenNachHintenToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.miDelActPage = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator21 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripSeparator20 = new System.Windows.Forms.ToolStripSeparator();
            this.geraderückenToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.miGetDirToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.miDateiSpeichernUnterToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator15 = new System.Windows.Forms.ToolStripSeparator();
            this.ansichtToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ersteSeiteToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.vorherigeSeiteToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.folgendeSeiteToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.letzteSeiteToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.vergroessernToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.verkleinernToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ganzeSeiteToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem2 = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.miEigenschaftenToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.miSelectTwainToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.bildKomprimierungsrateToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.pDFInhalteToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PdfKompKeine = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PdfKompStandard = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PdfKompFlate = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PdfKompCCITT4 = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PdfKompJPEG = new System.Windows.Forms.ToolStripMenuItem();
            this.tIFFToolStripMenuItem2 = new System.Windows.Forms.ToolStripMenuItem();
            this.keineKompressionToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.autoToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.lZWverlustfreiToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.jPEGStandardToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.oJPEGV60ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.adobeDeflateToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.nextToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.thunderScanToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.packBitsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.rleToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.faxToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.faxCITTToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.faxCITTG4ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.faxCCITTRLEWToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.jPGToolStripMenuItem2 = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PictureComp100 = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PictureComp95 = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PictureComp90 = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PictureComp85 = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PictureComp80 = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PictureComp75 = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PictureComp70 = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PictureComp65 = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PictureComp60 = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PictureComp55 = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PictureComp50 = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PictureComp45 = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PictureComp40 = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PictureComp35 = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PictureComp30 = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PictureComp25 = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PictureComp20 = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PictureComp15 = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PictureComp10 = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_PictureComp5 = new System.Windows.Forms.ToolStripMenuItem();
            this.ablageformatToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.tIFFToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
            this.jPGToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
            this.pNGToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
            this.bildPDFToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.bildPDFAToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.textUndBildPdfToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.textUndBildPDFAToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
            this.beimNächstenScanToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this._miShowPreScanWindowStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.miEinzugJa = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator8 = new System.Windows.Forms.ToolStripSeparator();
            this.miBeidseitigScannenToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.miMehrSeitenScantoolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.miMehrereScannsInEinDokumentToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator10 = new System.Windows.Forms.ToolStripSeparator();
            this.miScanSwToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.miScanGrauToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.miScanFarbig1ToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.miScanFarbig2ToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator13 = new System.Windows.Forms.ToolStripSeparator();
            this.miBildUm90GradDrehenToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.miBildUm180GradDrehenToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator18 = new System.Windows.Forms.ToolStripSeparator();
            this.miAutomatischDenKontrastAnpassenToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.miAutomatischeAnpassungDerGroesseToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.miAutomatischRauschenEntfernenToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.miAutomatischSchwarzeRaenderEntfernenToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.automatischeRotationDesScannersNutzenToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.miAutomatischGeraderueckenToolStrip = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator25 = new System.Windows.Forms.ToolStripSeparator();
            this.mi_UseEzTwainScan = new System.Windows.Forms.ToolStripMenuItem();
            this.miInfo = new System.Windows.Forms.ToolStripMenuItem();
            this.gdViewer1 = new GdPicture.GdViewer();
            this.listView1 = new System.Windows.Forms.ListView();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.statustext = new System.Windows.Forms.TextBox();
            this.toolStripContainer1 = new System.Windows.Forms.ToolStripContainer();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.btnSource = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
            this.cboTyp = new System.Windows.Forms.ToolStripComboBox();
            this.btnScan = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.btnAblage = new System.Windows.Forms.ToolStripButton();
            this.btnAblageSplit = new System.Windows.Forms.ToolStripSplitButton();
            this.internToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.externToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator11 = new System.Windows.Forms.ToolStripSeparator();
            this.btnFirst = new System.Windows.Forms.ToolStripButton();
            this.btnbefore = new System.Windows.Forms.ToolStripButton();
            this.btnNext = new System.Windows.Forms.ToolStripButton();
            this.btnLast = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator22 = new System.Windows.Forms.ToolStripSeparator();
            this.btnPlus = new System.Windows.Forms.ToolStripButton();
            this.btnMinus = new System.Windows.Forms.ToolStripButton();
            this.btnPage = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.btnUp = new System.Windows.Forms.ToolStripButton();
            this.btnDown = new System.Windows.Forms.ToolStripButton();
            this.btnDelActPage = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator24 = new System.Windows.Forms.ToolStripSeparator();
            this.btn2Grey = new System.Windows.Forms.ToolStripButton();
            this.btn2SW = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator17 = new System.Windows.Forms.ToolStripSeparator();
            this.btnAutodrew = new System.Windows.Forms.ToolStripButton();
            this.bnRotateRight90 = new System.Windows.Forms.ToolStripButton();
            this.btnRotate180 = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator23 = new System.Windows.Forms.ToolStripSeparator();
            this.btnShowTwainPreScanOptions = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator12 = new System.Windows.Forms.ToolStripSeparator();
            this.btnPDFA = new System.Windows.Forms.ToolStripButton();
            this.btnText = new System.Windows.Forms.ToolStripButton();
            this.btnOpen = new System.Windows.Forms.ToolStripButton();
            this.btn90Right = new System.Windows.Forms.ToolStripButton();
            this.menuStrip1.SuspendLayout();
            this.toolStripContainer1.TopToolStripPanel.SuspendLayout();
            this.toolStripContainer1.SuspendLayout();
            this.toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // menuStrip1
            // 
            this.menuStrip1.AllowMerge = false;
            this.menuStrip1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.menuStrip1.AutoSize = false;
            this.menuStrip1.Dock = System.Windows.Forms.DockStyle.None;
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mi_MenuToolStrip,
            this.mi_AblageToolStrip,
            this.ansichtToolStripMenuItem,
            this.miEigenschaftenToolStrip,
            this.miInfo});
            this.menuStrip1.Location = new System.Drawing.Point(0, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Size = new System.Drawing.Size(633, 25);
            this.menuStrip1.TabIndex = 0;
            this.menuStrip1.Text = "menuStrip1";
            // 
            // mi_MenuToolStrip
            // 
            this.mi_MenuToolStrip.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miOeffnenToolStrip,
            this.toolStripSeparator7,
            this.miScanToolStrip,
            this.toolStripSeparator19,
            this.miBeenden,
            this.toolStripSeparator6,
            this.speicherformatToolStripMenuItem,
            this.miGetDir1ToolStrip,
            this.miSpeichernUnterToolStrip,
            this.miAblage,
            this.toolStripSeparator26});
            this.mi_MenuToolStrip.Name = "mi_MenuToolStrip";
            this.mi_MenuToolStrip.Size = new System.Drawing.Size(46, 21);
            this.mi_MenuToolStrip.Text = "&Datei";
            // 
            // miOeffnenToolStrip
            // 
            this.miOeffnenToolStrip.Image = ((System.Drawing.Image)(resources.GetObject("miOeffnenToolStrip.Image")));
            this.miOeffnenToolStrip.Name = "miOeffnenToolStrip";
            this.miOeffnenToolStrip.Size = new System.Drawing.Size(351, 22);
            this.miOeffnenToolStrip.Text = "Ö&ffnen ...";
            this.miOeffnenToolStrip.Click += new System.EventHandler(this.miOeffnenToolStrip_Click);
            // 
            // toolStripSeparator7
            // 
            this.toolStripSeparator7.Name = "toolStripSeparator7";
            this.toolStripSeparator7.Size = new System.Drawing.Size(348, 6);
            // 
            // miScanToolStrip
            // 
            this.miScanToolStrip.Image = ((System.Drawing.Image)(resources.GetObject("miScanToolStrip.Image")));
            this.miScanToolStrip.Name = "miScanToolStrip";
            this.miScanToolStrip.Size = new System.Drawing.Size(351, 22);
            this.miScanToolStrip.Text = "&Scannen";
            this.miScanToolStrip.Click += new System.EventHandler(this.miScannenToolStrip_Click);
            // 
            // toolStripSeparator19
            // 
            this.toolStripSeparator19.Name = "toolStripSeparator19";
            this.toolStripSeparator19.Size = new System.Drawing.Size(348, 6);
            // 
            // miBeenden
            // 
            this.miBeenden.Image = global::braraVio.AddOns.Dms.DirectScan.GuiLibrary.Properties.Resources.Cancel;
            this.miBeenden.Name = "miBeenden";
            this.miBeenden.Size = new System.Drawing.Size(351, 22);
            this.miBeenden.Text = "B&eenden der Anwendung ohne Speichern";
            this.miBeenden.Click += new System.EventHandler(this.miBeenden_Click);
            // 
            // toolStripSeparator6
            // 
            this.toolStripSeparator6.Name = "toolStripSeparator6";
            this.toolStripSeparator6.Size = new System.Drawing.Size(348, 6);
            // 
            // speicherformatToolStripMenuItem
            // 
            this.speicherformatToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.pDFBildToolStripMenuItem,
            this.pDFANurBilderToolStripMenuItem,
            this.pDFMitToolStripMenuItem,
            this.textUndBildPDFAToolStripMenuItem,
            this.tIFFToolStripMenuItem,
            this.jPGToolStripMenuItem,
            this.pNGToolStripMenuItem});
            this.speicherformatToolStripMenuItem.Name = "speicherformatToolStripMenuItem";
            this.speicherformatToolStripMenuItem.Size = new System.Drawing.Size(351, 22);
            this.speicherformatToolStripMenuItem.Text = "Speicher&format ";
            // 
            // pDFBildToolStripMenuItem
            // 
            this.pDFBildToolStripMenuItem.Name = "pDFBildToolStripMenuItem";
            this.pDFBildToolStripMenuItem.Size = new System.Drawing.Size(188, 22);
            this.pDFBildToolStripMenuItem.Text = "Bild - PDF";
            this.pDFBildToolStripMenuItem.Click += new System.EventHandler(this.pDFBildToolStripMenuItem_Click);
            // 
            // pDFANurBilderToolStripMenuItem
            // 
            this.pDFANurBilderToolStripMenuItem.Name = "pDFANurBilderToolStripMenuItem";
            this.pDFANurBilderToolStripMenuItem.Size = new System.Drawing.Size(188, 22);
            this.pDFANurBilderToolStripMenuItem.Text = "Bild - PDF/A";
            this.pDFANurBilderToolStripMenuItem.Click += new System.EventHandler(this.pDFANurBilderToolStripMenuItem_Click);
            // 
            // pDFMitToolStripMenuItem
            // 
            this.pDFMitToolStripMenuItem.Name = "pDFMitToolStripMenuItem";
            this.pDFMitToolStripMenuItem.Size = new System.Drawing.Size(188, 22);
            this.pDFMitToolStripMenuItem.Text = "Text und Bild - PDF";
            this.pDFMitToolStripMenuItem.Click += new System.EventHandler(this.pDFMitToolStripMenuItem_Click);
            // 
            // textUndBildPDFAToolStripMenuItem
            // 
            this.textUndBildPDFAToolStripMenuItem.Name = "textUndBildPDFAToolStripMenuItem";
            this.textUndBildPDFAToolStripMenuItem.Size = new System.Drawing.Size(188, 22);
            this.textUndBildPDFAToolStripMenuItem.Text = "Text und Bild - PDF/A";
            this.textUndBildPDFAToolStripMenuItem.Click += new System.EventHandler(this.textUndBildPDFAToolStripMenuItem_Click);
            // 
            // tIFFToolStripMenuItem
            // 
            this.tIFFToolStripMenuItem.Name = "tIFFToolStripMenuItem";
            this.tIFFToolStripMenuItem.Size = new System.Drawing.Size(188, 22);
            this.tIFFToolStripMenuItem.Text = _tif;
            this.tIFFToolStripMenuItem.Click += new System.EventHandler(this.tIFFToolStripMenuItem_Click);
            // 
            // jPGToolStripMenuItem
            // 
            this.jPGToolStripMenuItem.Name = "jPGToolStripMenuItem";
            this.jPGToolStripMenuItem.Size = new System.Drawing.Size(188, 22);
            this.jPGToolStripMenuItem.Text = _jpg;
            this.jPGToolStripMenuItem.Click += new System.EventHandler(this.jPGToolStripMenuItem_Click);
            // 
            // pNGToolStripMenuItem
            // 
            this.pNGToolStripMenuItem.Name = "pNGToolStripMenuItem";
            this.pNGToolStripMenuItem.Size = new System.Drawing.Size(188, 22);
            this.pNGToolStripMenuItem.Text = _png;
            this.pNGToolStripMenuItem.Click += new System.EventHandler(this.pNGToolStripMenuItem_Click);
            // 
            // miGetDir1ToolStrip
            // 
            this.miGetDir1ToolStrip.Name = "miGetDir1ToolStrip";
            this.miGetDir1ToolStrip.Size = new System.Drawing.Size(351, 22);
            this.miGetDir1ToolStrip.Text = "Standard&ordner wählen  z.Z. deaktiviert";
            this.miGetDir1ToolStrip.Visible = false;
            this.miGetDir1ToolStrip.Click += new System.EventHandler(this.miGetDir1ToolStrip_Click);
            // 
            // miSpeichernUnterToolStrip
            // 
            this.miSpeichernUnterToolStrip.Image = ((System.Drawing.Image)(resources.GetObject("miSpeichernUnterToolStrip.Image")));
            this.miSpeichernUnterToolStrip.Name = "miSpeichernUnterToolStrip";
            this.miSpeichernUnterToolStrip.Size = new System.Drawing.Size(351, 22);
            this.miSpeichernUnterToolStrip.Text = "Speichern &unter ... ";
            this.miSpeichernUnterToolStrip.Click += new System.EventHandler(this.miSpeichernUnterToolStrip_Click);
            // 
            // miAblage
            // 
            this.miAblage.Image = ((System.Drawing.Image)(resources.GetObject("miAblage.Image")));
            this.miAblage.Name = "miAblage";
            this.miAblage.Size = new System.Drawing.Size(351, 22);
            this.miAblage.Text = "Speichern in &braraVio und Beenden der Anwendung";
            this.miAblage.Click += new System.EventHandler(this.miAblage_Click);
            // 
            // toolStripSeparator26
            // 
            this.toolStripSeparator26.Name = "toolStripSeparator26";
            this.toolStripSeparator26.Size = new System.Drawing.Size(348, 6);
            // 
            // mi_AblageToolStrip
            // 
            this.mi_AblageToolStrip.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.dokumentToolStripMenuItem,
            this.miPDFA,
            this.miText,
            this.toolStripSeparator9,
            this.seiteToolStripMenuItem,
            this.drehen90NachRechtsToolStripMenuItem,
            this.drehen180ToolStripMenuItem,
            this.toolStripSeparator14,
            this.miInSWwandelnToolStrip,
            this.miInGrauWandelnToolStrip,
            this.toolStripSeparator16,
            this.verschiebenNachVornToolStripMenuItem,
            this.verschiebenNachHintenToolStripMenuItem,
            this.miDelActPage,
            this.toolStripSeparator21,
            this.toolStripSeparator20,
            this.geraderückenToolStripMenuItem,
            this.miGetDirToolStrip,
            this.miDateiSpeichernUnterToolStrip,
            this.toolStripSeparator15});
            this.mi_AblageToolStrip.Name = "mi_AblageToolStrip";
            this.mi_AblageToolStrip.Size = new System.Drawing.Size(75, 21);
            this.mi_AblageToolStrip.Text = "&Bearbeiten";
            this.mi_AblageToolStrip.Click += new System.EventHandler(this.miAblageToolStrip_Click);
            // 
            // dokumentToolStripMenuItem
            // 
            this.dokumentToolStripMenuItem.Enabled = false;
            this.dokumentToolStripMenuItem.Name = "dokumentToolStripMenuItem";
            this.dokumentToolStripMenuItem.Size = new System.Drawing.Size(279, 22);
            this.dokumentToolStripMenuItem.Text = "Dokument:";
            this.dokumentToolStripMenuItem.Visible = false;
            // 
            // miPDFA
            // 
            this.miPDFA.Checked = true;
            this.miPDFA.CheckState = System.Windows.Forms.CheckState.Checked;
            this.miPDFA.Name = "miPDFA";
            this.miPDFA.Size = new System.Drawing.Size(279, 22);
            this.miPDFA.Text = "Ablage PDF als PDF/A";
            this.miPDFA.Visible = false;
            this.miPDFA.Click += new System.EventHandler(this.miPDFA_Click);
            // 
            // miText
            // 
            this.miText.Checked = true;
            this.miText.CheckState = System.Windows.Forms.CheckState.Checked;
            this.miText.Name = "miText";
            this.miText.Size = new System.Drawing.Size(279, 22);
            this.miText.Text = "Ablage PDF mit hinterlegtem Text";
            this.miText.Visible = false;
            this.miText.Click += new System.EventHandler(this.miText_Click);
            // 
            // toolStripSeparator9
            // 
            this.toolStripSeparator9.Name = "toolStripSeparator9";
            this.toolStripSeparator9.Size = new System.Drawing.Size(276, 6);
            this.toolStripSeparator9.Visible = false;
            // 
            // seiteToolStripMenuItem
            // 
            this.seiteToolStripMenuItem.Enabled = false;
            this.seiteToolStripMenuItem.Name = "seiteToolStripMenuItem";
            this.seiteToolStripMenuItem.Size = new System.Drawing.Size(279, 22);
            this.seiteToolStripMenuItem.Text = "Seite:";
            // 
            // drehen90NachRechtsToolStripMenuItem
            // 
            this.drehen90NachRechtsToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("drehen90NachRechtsToolStripMenuItem.Image")));
            this.drehen90NachRechtsToolStripMenuItem.Name = "drehen90NachRechtsToolStripMenuItem";
            this.drehen90NachRechtsToolStripMenuItem.Size = new System.Drawing.Size(279, 22);
            this.drehen90NachRechtsToolStripMenuItem.Text = "Drehen 90° nach rechts";
            this.drehen90NachRechtsToolStripMenuItem.Click += new System.EventHandler(this.drehen90NachRechtsToolStripMenuItem_Click);
            // 
            // drehen180ToolStripMenuItem
            // 
            this.drehen180ToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("drehen180ToolStripMenuItem.Image")));
            this.drehen180ToolStripMenuItem.Name = "drehen180ToolStripMenuItem";
            this.drehen180ToolStripMenuItem.Size = new System.Drawing.Size(279, 22);
            this.drehen180ToolStripMenuItem.Text = "Drehen 180° ";
            this.drehen180ToolStripMenuItem.Click += new System.EventHandler(this.drehen180ToolStripMenuItem_Click);
            // 
            // toolStripSeparator14
            // 
            this.toolStripSeparator14.Name = "toolStripSeparator14";
            this.toolStripSeparator14.Size = new System.Drawing.Size(276, 6);
            // 
            // miInSWwandelnToolStrip
            // 
            this.miInSWwandelnToolStrip.Image = ((System.Drawing.Image)(resources.GetObject("miInSWwandelnToolStrip.Image")));
            this.miInSWwandelnToolStrip.Name = "miInSWwandelnToolStrip";
            this.miInSWwandelnToolStrip.Size = new System.Drawing.Size(279, 22);
            this.miInSWwandelnToolStrip.Text = "In Schwarz/Weiß wandeln";
            this.miInSWwandelnToolStrip.Click += new System.EventHandler(this.miInSWwandelnToolStrip_Click);
            // 
            // miInGrauWandelnToolStrip
            // 
            this.miInGrauWandelnToolStrip.Image = ((System.Drawing.Image)(resources.GetObject("miInGrauWandelnToolStrip.Image")));
            this.miInGrauWandelnToolStrip.Name = "miInGrauWandelnToolStrip";
            this.miInGrauWandelnToolStrip.Size = new System.Drawing.Size(279, 22);
            this.miInGrauWandelnToolStrip.Text = "In Graustufen wandeln";
            this.miInGrauWandelnToolStrip.Click += new System.EventHandler(this.miInGrauWandelnToolStrip_Click);
            // 
            // toolStripSeparator16
            // 
            this.toolStripSeparator16.Name = "toolStripSeparator16";
            this.toolStripSeparator16.Size = new System.Drawing.Size(276, 6);
            // 
            // verschiebenNachVornToolStripMenuItem
            // 
            this.verschiebenNachVornToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("verschiebenNachVornToolStripMenuItem.Image")));
            this.verschiebenNachVornToolStripMenuItem.Name = "verschiebenNachVornToolStripMenuItem";
            this.verschiebenNachVornToolStripMenuItem.Size = new System.Drawing.Size(279, 22);
            this.verschiebenNachVornToolStripMenuItem.Text = "Verschieben nach vorn";
            this.verschiebenNachVornToolStripMenuItem.Click += new System.EventHandler(this.verschiebenNachVornToolStripMenuItem_Click);
            // 
            // verschiebenNachHintenToolStripMenuItem
            // 
            this.verschiebenNachHintenToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("verschiebenNachHintenToolStripMenuItem.Image")));
            this.verschiebenNachHintenToolStripMenuItem.Name = "verschiebenNachHintenToolStripMenuItem";
            this.verschiebenNachHintenToolStripMenuItem.Size = new System.Drawing.Size(279, 22);
            this.verschiebenNachHintenToolStripMenuItem.Text = "Verschieben nach hinten";
            this.verschiebenNachHintenToolStripMenuItem.Click += new System.EventHandler(this.verschiebenNachHintenToolStripMenuItem_Click);
            // 
            // miDelActPage
            // 
            this.miDelActPage.Image = ((System.Drawing.Image)(resources.GetObject("miDelActPage.Image")));
            this.miDelActPage.Name = "miDelActPage";
            this.miDelActPage.Size = new System.Drawing.Size(279, 22);
            this.miDelActPage.Text = "Entfernen";
            this.miDelActPage.Click += new System.EventHandler(this.miDelActPage_Click);
            // 
            // toolStripSeparator21
            // 
            this.toolStripSeparator21.Name = "toolStripSeparator21";
            this.toolStripSeparator21.Size = new System.Drawing.Size(276, 6);
            // 
            // toolStripSeparator20
            // 
            this.toolStripSeparator20.Name = "toolStripSeparator20";
            this.toolStripSeparator20.Size = new System.Drawing.Size(276, 6);
            this.toolStripSeparator20.Visible = false;
            // 
            // geraderückenToolStripMenuItem
            // 
            this.geraderückenToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("geraderückenToolStripMenuItem.Image")));
            this.geraderückenToolStripMenuItem.Name = "geraderückenToolStripMenuItem";
            this.geraderückenToolStripMenuItem.Size = new System.Drawing.Size(279, 22);
            this.geraderückenToolStripMenuItem.Text = "&Geraderücken";
            this.geraderückenToolStripMenuItem.Click += new System.EventHandler(this.geraderückenToolStripMenuItem_Click);
            // 
            // miGetDirToolStrip
            // 
            this.miGetDirToolStrip.Name = "miGetDirToolStrip";
            this.miGetDirToolStrip.Size = new System.Drawing.Size(279, 22);
            this.miGetDirToolStrip.Text = "Standard&ordner wählen  z.Z. deaktiviert";
            this.miGetDirToolStrip.Visible = false;
            this.miGetDirToolStrip.Click += new System.EventHandler(this.miGetDirToolStrip_Click);
            // 
            // miDateiSpeichernUnterToolStrip
            // 
            this.miDateiSpeichernUnterToolStrip.Name = "miDateiSpeichernUnterToolStrip";
            this.miDateiSpeichernUnterToolStrip.Size = new System.Drawing.Size(279, 22);
            this.miDateiSpeichernUnterToolStrip.Text = "Datei Speichern &unter  z.Z. deaktiviert";
            this.miDateiSpeichernUnterToolStrip.Visible = false;
            this.miDateiSpeichernUnterToolStrip.Click += new System.EventHandler(this.miDateiSpeichernUnterToolStrip_Click);
            // 
            // toolStripSeparator15
            // 
            this.toolStripSeparator15.Name = "toolStripSeparator15";
            this.toolStripSeparator15.Size = new System.Drawing.Size(276, 6);
            this.toolStripSeparator15.Visible = false;
            // 
            // ansichtToolStripMenuItem
            // 
            this.ansichtToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.ersteSeiteToolStripMenuItem,
            this.vorherigeSeiteToolStripMenuItem,
            this.folgendeSeiteToolStripMenuItem,
            this.letzteSeiteToolStripMenuItem,
            this.toolStripSeparator1,
            this.vergroessernToolStripMenuItem,
            this.verkleinernToolStripMenuItem,
            this.ganzeSeiteToolStripMenuItem,
            this.toolStripMenuItem2,
            this.toolStripSeparator2});
            this.ansichtToolStripMenuItem.Name = "ansichtToolStripMenuItem";
            this.ansichtToolStripMenuItem.Size = new System.Drawing.Size(59, 21);
            this.ansichtToolStripMenuItem.Text = "&Ansicht";
            // 
            // ersteSeiteToolStripMenuItem
            // 
            this.ersteSeiteToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("ersteSeiteToolStripMenuItem.Image")));
            this.ersteSeiteToolStripMenuItem.Name = "ersteSeiteToolStripMenuItem";
            this.ersteSeiteToolStripMenuItem.Size = new System.Drawing.Size(153, 22);
            this.ersteSeiteToolStripMenuItem.Text = "Erste Seite";
            this.ersteSeiteToolStripMenuItem.Click += new System.EventHandler(this.ersteSeiteToolStripMenuItem_Click);
            // 
            // vorherigeSeiteToolStripMenuItem
            // 
            this.vorherigeSeiteToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("vorherigeSeiteToolStripMenuItem.Image")));
            this.vorherigeSeiteToolStripMenuItem.Name = "vorherigeSeiteToolStripMenuItem";
            this.vorherigeSeiteToolStripMenuItem.Size = new System.Drawing.Size(153, 22);
            this.vorherigeSeiteToolStripMenuItem.Text = "Vorherige Seite";
            this.vorherigeSeiteToolStripMenuItem.Click += new System.EventHandler(this.vorherigeSeiteToolStripMenuItem_Click);
            // 
            // folgendeSeiteToolStripMenuItem
            // 
            this.folgendeSeiteToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("folgendeSeiteToolStripMenuItem.Image")));
            this.folgendeSeiteToolStripMenuItem.Name = "folgendeSeiteToolStripMenuItem";
            this.folgendeSeiteToolStripMenuItem.Size = new System.Drawing.Size(153, 22);
            this.folgendeSeiteToolStripMenuItem.Text = "Nächste Seite";
            this.folgendeSeiteToolStripMenuItem.Click += new System.EventHandler(this.folgendeSeiteToolStripMenuItem_Click);
            // 
            // letzteSeiteToolStripMenuItem
            // 
            this.letzteSeiteToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("letzteSeiteToolStripMenuItem.Image")));
            this.letzteSeiteToolStripMenuItem.Name = "letzteSeiteToolStripMenuItem";
            this.letzteSeiteToolStripMenuItem.Size = new System.Drawing.Size(153, 22);
            this.letzteSeiteToolStripMenuItem.Text = "Letzte Seite";
            this.letzteSeiteToolStripMenuItem.Click += new System.EventHandler(this.letzteSeiteToolStripMenuItem_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(150, 6);
            // 
            // vergroessernToolStripMenuItem
            // 
            this.vergroessernToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("vergroessernToolStripMenuItem.Image")));
            this.vergroessernToolStripMenuItem.Name = "vergroessernToolStripMenuItem";
            this.vergroessernToolStripMenuItem.Size = new System.Drawing.Size(153, 22);
            this.vergroessernToolStripMenuItem.Text = "Vergrößern";
            this.vergroessernToolStripMenuItem.Click += new System.EventHandler(this.vergroessernToolStripMenuItem_Click);
            // 
            // verkleinernToolStripMenuItem
            // 
            this.verkleinernToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("verkleinernToolStripMenuItem.Image")));
            this.verkleinernToolStripMenuItem.Name = "verkleinernToolStripMenuItem";
            this.verkleinernToolStripMenuItem.Size = new System.Drawing.Size(153, 22);
            this.verkleinernToolStripMenuItem.Text = "Verkleinern";
            this.verkleinernToolStripMenuItem.Click += new System.EventHandler(this.verkleinernToolStripMenuItem_Click);
            // 
            // ganzeSeiteToolStripMenuItem
            // 
            this.ganzeSeiteToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("ganzeSeiteToolStripMenuItem.Image")));
            this.ganzeSeiteToolStripMenuItem.Name = "ganzeSeiteToolStripMenuItem";
            this.ganzeSeiteToolStripMenuItem.Size = new System.Drawing.Size(153, 22);
            this.ganzeSeiteToolStripMenuItem.Text = "Ganze Seite";
            this.ganzeSeiteToolStripMenuItem.Click += new System.EventHandler(this.ganzeSeiteToolStripMenuItem_Click);
            // 
            // toolStripMenuItem2
            // 
            this.toolStripMenuItem2.Name = "toolStripMenuItem2";
            this.toolStripMenuItem2.Size = new System.Drawing.Size(153, 22);
            this.toolStripMenuItem2.Text = "100%";
            this.toolStripMenuItem2.Click += new System.EventHandler(this.toolStripMenuItem2_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(150, 6);
            this.toolStripSeparator2.Visible = false;
            // 
            // miEigenschaftenToolStrip
            // 
            this.miEigenschaftenToolStrip.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miSelectTwainToolStrip,
            this.bildKomprimierungsrateToolStripMenuItem,
            this.ablageformatToolStripMenuItem,
            this.beimNächstenScanToolStripMenuItem});
            this.miEigenschaftenToolStrip.Name = "miEigenschaftenToolStrip";
            this.miEigenschaftenToolStrip.Size = new System.Drawing.Size(49, 21);
            this.miEigenschaftenToolStrip.Text = "E&xtras";
            // 
            // miSelectTwainToolStrip
            // 
            this.miSelectTwainToolStrip.Image = ((System.Drawing.Image)(resources.GetObject("miSelectTwainToolStrip.Image")));
            this.miSelectTwainToolStrip.Name = "miSelectTwainToolStrip";
            this.miSelectTwainToolStrip.Size = new System.Drawing.Size(194, 22);
            this.miSelectTwainToolStrip.Text = "Scanner &Quelle wählen";
            this.miSelectTwainToolStrip.Click += new System.EventHandler(this.miSelectTwainToolStrip_Click);
            // 
            // bildKomprimierungsrateToolStripMenuItem
            // 
            this.bildKomprimierungsrateToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.pDFInhalteToolStripMenuItem,
            this.tIFFToolStripMenuItem2,
            this.jPGToolStripMenuItem2});
            this.bildKomprimierungsrateToolStripMenuItem.Name = "bildKomprimierungsrateToolStripMenuItem";
            this.bildKomprimierungsrateToolStripMenuItem.Size = new System.Drawing.Size(194, 22);
            this.bildKomprimierungsrateToolStripMenuItem.Text = "Bild-Komprimierung";
            // 
            // pDFInhalteToolStripMenuItem
            // 
            this.pDFInhalteToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mi_PdfKompKeine,
            this.mi_PdfKompStandard,
            this.mi_PdfKompFlate,
            this.mi_PdfKompCCITT4,
            this.mi_PdfKompJPEG});
            this.pDFInhalteToolStripMenuItem.Name = "pDFInhalteToolStripMenuItem";
            this.pDFInhalteToolStripMenuItem.Size = new System.Drawing.Size(211, 22);
            this.pDFInhalteToolStripMenuItem.Text = "PDF-Komprimierung";
            this.pDFInhalteToolStripMenuItem.Visible = false;
            // 
            // mi_PdfKompKeine
            // 
            this.mi_PdfKompKeine.Name = "mi_PdfKompKeine";
            this.mi_PdfKompKeine.Size = new System.Drawing.Size(248, 22);
            this.mi_PdfKompKeine.Text = "keine Komprimierung";
            this.mi_PdfKompKeine.Click += new System.EventHandler(this.mi_PdfKompKeine_Click);
            // 
            // mi_PdfKompStandard
            // 
            this.mi_PdfKompStandard.Name = "mi_PdfKompStandard";
            this.mi_PdfKompStandard.Size = new System.Drawing.Size(248, 22);
            this.mi_PdfKompStandard.Text = "Standard-Komprimierung";
            this.mi_PdfKompStandard.Click += new System.EventHandler(this.mi_PdfKompStandard_Click);
            // 
            // mi_PdfKompFlate
            // 
            this.mi_PdfKompFlate.Name = "mi_PdfKompFlate";
            this.mi_PdfKompFlate.Size = new System.Drawing.Size(248, 22);
            this.mi_PdfKompFlate.Text = "Flate-Komprimierung";
            this.mi_PdfKompFlate.Click += new System.EventHandler(this.mi_PdfKompFlate_Click);
            // 
            // mi_PdfKompCCITT4
            // 
            this.mi_PdfKompCCITT4.Name = "mi_PdfKompCCITT4";
            this.mi_PdfKompCCITT4.Size = new System.Drawing.Size(248, 22);
            this.mi_PdfKompCCITT4.Text = "CCITT4-Komprimierung";
            this.mi_PdfKompCCITT4.Click += new System.EventHandler(this.mi_PdfKompCCITT4_Click);
            // 
            // mi_PdfKompJPEG
            // 
            this.mi_PdfKompJPEG.Name = "mi_PdfKompJPEG";
            this.mi_PdfKompJPEG.Size = new System.Drawing.Size(248, 22);
            this.mi_PdfKompJPEG.Text = "Komprimierung mit JPG-Qualität";
            this.mi_PdfKompJPEG.Click += new System.EventHandler(this.mi_PdfKompJPEG_Click);
            // 
            // tIFFToolStripMenuItem2
            // 
            this.tIFFToolStripMenuItem2.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.keineKompressionToolStripMenuItem,
            this.autoToolStripMenuItem,
            this.lZWverlustfreiToolStripMenuItem,
            this.jPEGStandardToolStripMenuItem,
            this.oJPEGV60ToolStripMenuItem,
            this.adobeDeflateToolStripMenuItem,
            this.nextToolStripMenuItem,
            this.thunderScanToolStripMenuItem,
            this.packBitsToolStripMenuItem,
            this.rleToolStripMenuItem,
            this.faxToolStripMenuItem,
            this.faxCITTToolStripMenuItem,
            this.faxCITTG4ToolStripMenuItem,
            this.faxCCITTRLEWToolStripMenuItem});
            this.tIFFToolStripMenuItem2.Name = "tIFFToolStripMenuItem2";
            this.tIFFToolStripMenuItem2.Size = new System.Drawing.Size(211, 22);
            this.tIFFToolStripMenuItem2.Text = "TIFF-Dateikomprimierung";
            // 
            // keineKompressionToolStripMenuItem
            // 
            this.keineKompressionToolStripMenuItem.Name = "keineKompressionToolStripMenuItem";
            this.keineKompressionToolStripMenuItem.Size = new System.Drawing.Size(265, 22);
            this.keineKompressionToolStripMenuItem.Text = "keine Komprimierung";
            this.keineKompressionToolStripMenuItem.Click += new System.EventHandler(this.keineKompressionToolStripMenuItem_Click);
            // 
            // autoToolStripMenuItem
            // 
            this.autoToolStripMenuItem.Name = "autoToolStripMenuItem";
            this.autoToolStripMenuItem.Size = new System.Drawing.Size(265, 22);
            this.autoToolStripMenuItem.Text = "Auto";
            this.autoToolStripMenuItem.Click += new System.EventHandler(this.autoToolStripMenuItem_Click);
            // 
            // lZWverlustfreiToolStripMenuItem
            // 
            this.lZWverlustfreiToolStripMenuItem.Name = "lZWverlustfreiToolStripMenuItem";
            this.lZWverlustfreiToolStripMenuItem.Size = new System.Drawing.Size(265, 22);
            this.lZWverlustfreiToolStripMenuItem.Text = "LZW (verlustfrei)";
            this.lZWverlustfreiToolStripMenuItem.Click += new System.EventHandler(this.lZWverlustfreiToolStripMenuItem_Click);
            // 
            // jPEGStandardToolStripMenuItem
            // 
            this.jPEGStandardToolStripMenuItem.Name = "jPEGStandardToolStripMenuItem";
            this.jPEGStandardToolStripMenuItem.Size = new System.Drawing.Size(265, 22);
            this.jPEGStandardToolStripMenuItem.Text = "JPEG Standard";
            this.jPEGStandardToolStripMenuItem.Click += new System.EventHandler(this.jPEGStandardToolStripMenuItem_Click);
            // 
            // oJPEGV60ToolStripMenuItem
            // 
            this.oJPEGV60ToolStripMenuItem.Name = "oJPEGV60ToolStripMenuItem";
            this.oJPEGV60ToolStripMenuItem.Size = new System.Drawing.Size(265, 22);
            this.oJPEGV60ToolStripMenuItem.Text = "OJPEG v6.0";
            this.oJPEGV60ToolStripMenuItem.Click += new System.EventHandler(this.oJPEGV60ToolStripMenuItem_Click);
            // 
            // adobeDeflateToolStripMenuItem
            // 
            this.adobeDeflateToolStripMenuItem.Name = "adobeDeflateToolStripMenuItem";
            this.adobeDeflateToolStripMenuItem.Size = new System.Drawing.Size(265, 22);
            this.adobeDeflateToolStripMenuItem.Text = "AdobeDeflate";
            this.adobeDeflateToolStripMenuItem.Click += new System.EventHandler(this.adobeDeflateToolStripMenuItem_Click);
            // 
            // nextToolStripMenuItem
            // 
            this.nextToolStripMenuItem.Name = "nextToolStripMenuItem";
            this.nextToolStripMenuItem.Size = new System.Drawing.Size(265, 22);
            this.nextToolStripMenuItem.Text = "Next";
            this.nextToolStripMenuItem.Click += new System.EventHandler(this.nextToolStripMenuItem_Click);
            // 
            // thunderScanToolStripMenuItem
            // 
            this.thunderScanToolStripMenuItem.Name = "thunderScanToolStripMenuItem";
            this.thunderScanToolStripMenuItem.Size = new System.Drawing.Size(265, 22);
            this.thunderScanToolStripMenuItem.Text = "ThunderScan";
            this.thunderScanToolStripMenuItem.Click += new System.EventHandler(this.thunderScanToolStripMenuItem_Click);
            // 
            // packBitsToolStripMenuItem
            // 
            this.packBitsToolStripMenuItem.Name = "packBitsToolStripMenuItem";
            this.packBitsToolStripMenuItem.Size = new System.Drawing.Size(265, 22);
            this.packBitsToolStripMenuItem.Text = "PackBits";
            this.packBitsToolStripMenuItem.Click += new System.EventHandler(this.packBitsToolStripMenuItem_Click);
            // 
            // rleToolStripMenuItem
            // 
            this.rleToolStripMenuItem.Name = "rleToolStripMenuItem";
            this.rleToolStripMenuItem.Size = new System.Drawing.Size(265, 22);
            this.rleToolStripMenuItem.Text = "Rle";
            this.rleToolStripMenuItem.Click += new System.EventHandler(this.rleToolStripMenuItem_Click);
            // 
            // faxToolStripMenuItem
            // 
            this.faxToolStripMenuItem.Name = "faxToolStripMenuItem";
            this.faxToolStripMenuItem.Size = new System.Drawing.Size(265, 22);
            this.faxToolStripMenuItem.Text = "Fax CCITT modified Huffmnann RLE";
            this.faxToolStripMenuItem.Click += new System.EventHandler(this.faxToolStripMenuItem_Click);
            // 
            // faxCITTToolStripMenuItem
            // 
            this.faxCITTToolStripMenuItem.Name = "faxCITTToolStripMenuItem";
            this.faxCITTToolStripMenuItem.Size = new System.Drawing.Size(265, 22);
            this.faxCITTToolStripMenuItem.Text = "Fax CCITT G3";
            this.faxCITTToolStripMenuItem.Click += new System.EventHandler(this.faxCITTToolStripMenuItem_Click);
            // 
            // faxCITTG4ToolStripMenuItem
            // 
            this.faxCITTG4ToolStripMenuItem.Name = "faxCITTG4ToolStripMenuItem";
            this.faxCITTG4ToolStripMenuItem.Size = new System.Drawing.Size(265, 22);
            this.faxCITTG4ToolStripMenuItem.Text = "Fax CCITT G4";
            this.faxCITTG4ToolStripMenuItem.Click += new System.EventHandler(this.faxCITTG4ToolStripMenuItem_Click);
            // 
            // faxCCITTRLEWToolStripMenuItem
            // 
            this.faxCCITTRLEWToolStripMenuItem.Name = "faxCCITTRLEWToolStripMenuItem";
            this.faxCCITTRLEWToolStripMenuItem.Size = new System.Drawing.Size(265, 22);
            this.faxCCITTRLEWToolStripMenuItem.Text = "Fax CCITT RLEW";
            this.faxCCITTRLEWToolStripMenuItem.Click += new System.EventHandler(this.faxCCITTRLEWToolStripMenuItem_Click);
            // 
            // jPGToolStripMenuItem2
            // 
            this.jPGToolStripMenuItem2.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mi_PictureComp100,
            this.mi_PictureComp95,
            this.mi_PictureComp90,
            this.mi_PictureComp85,
            this.mi_PictureComp80,
            this.mi_PictureComp75,
            this.mi_PictureComp70,
            this.mi_PictureComp65,
            this.mi_PictureComp60,
            this.mi_PictureComp55,
            this.mi_PictureComp50,
            this.mi_PictureComp45,
            this.mi_PictureComp40,
            this.mi_PictureComp35,
            this.mi_PictureComp30,
            this.mi_PictureComp25,
            this.mi_PictureComp20,
            this.mi_PictureComp15,
            this.mi_PictureComp10,
            this.mi_PictureComp5});
            this.jPGToolStripMenuItem2.Name = "jPGToolStripMenuItem2";
            this.jPGToolStripMenuItem2.Size = new System.Drawing.Size(211, 22);
            this.jPGToolStripMenuItem2.Text = "JPG-Dateiqualität";
            // 
            // mi_PictureComp100
            // 
            this.mi_PictureComp100.Name = "mi_PictureComp100";
            this.mi_PictureComp100.Size = new System.Drawing.Size(92, 22);
            this.mi_PictureComp100.Text = "100";
            this.mi_PictureComp100.Click += new System.EventHandler(this.mi_PictureComp100_Click);
            // 
            // mi_PictureComp95
            // 
            this.mi_PictureComp95.Name = "mi_PictureComp95";
            this.mi_PictureComp95.Size = new System.Drawing.Size(92, 22);
            this.mi_PictureComp95.Text = "95";
            this.mi_PictureComp95.Click += new System.EventHandler(this.mi_PictureComp95_Click);
            // 
            // mi_PictureComp90
            // 
            this.mi_PictureComp90.Name = "mi_PictureComp90";
            this.mi_PictureComp90.Size = new System.Drawing.Size(92, 22);
            this.mi_PictureComp90.Text = "90";
            this.mi_PictureComp90.Click += new System.EventHandler(this.mi_PictureComp90_Click);
            // 
            // mi_PictureComp85
            // 
            this.mi_PictureComp85.Name = "mi_PictureComp85";
            this.mi_PictureComp85.Size = new System.Drawing.Size(92, 22);
            this.mi_PictureComp85.Text = "85";
            this.mi_PictureComp85.Click += new System.EventHandler(this.mi_PictureComp85_Click);
            // 
            // mi_PictureComp80
            // 
            this.mi_PictureComp80.Name = "mi_PictureComp80";
            this.mi_PictureComp80.Size = new System.Drawing.Size(92, 22);
            this.mi_PictureComp80.Text = "80";
            this.mi_PictureComp80.Click += new System.EventHandler(this.mi_PictureComp80_Click);
            // 
            // mi_PictureComp75
            // 
            this.mi_PictureComp75.Name = "mi_PictureComp75";
            this.mi_PictureComp75.Size = new System.Drawing.Size(92, 22);
            this.mi_PictureComp75.Text = "75";
            this.mi_PictureComp75.Click += new System.EventHandler(this.mi_PictureComp75_Click);
            // 
            // mi_PictureComp70
            // 
            this.mi_PictureComp70.Name = "mi_PictureComp70";
            this.mi_PictureComp70.Size = new System.Drawing.Size(92, 22);
            this.mi_PictureComp70.Text = "70";
            this.mi_PictureComp70.Click += new System.EventHandler(this.mi_PictureComp70_Click);
            // 
            // mi_PictureComp65
            // 
            this.mi_PictureComp65.Name = "mi_PictureComp65";
            this.mi_PictureComp65.Size = new System.Drawing.Size(92, 22);
            this.mi_PictureComp65.Text = "65";
            this.mi_PictureComp65.Click += new System.EventHandler(this.mi_PictureComp65_Click);
            // 
            // mi_PictureComp60
            // 
            this.mi_PictureComp60.Name = "mi_PictureComp60";
            this.mi_PictureComp60.Size = new System.Drawing.Size(92, 22);
            this.mi_PictureComp60.Text = "60";
            this.mi_PictureComp60.Click += new System.EventHandler(this.mi_PictureComp60_Click);
            // 
            // mi_PictureComp55
            // 
            this.mi_PictureComp55.Name = "mi_PictureComp55";
            this.mi_PictureComp55.Size = new System.Drawing.Size(92, 22);
            this.mi_PictureComp55.Text = "55";
            this.mi_PictureComp55.Click += new System.EventHandler(this.mi_PictureComp55_Click);
            // 
            // mi_PictureComp50
            // 
            this.mi_PictureComp50.Name = "mi_PictureComp50";
            this.mi_PictureComp50.Size = new System.Drawing.Size(92, 22);
            this.mi_PictureComp50.Text = "50";
            this.mi_PictureComp50.Click += new System.EventHandler(this.mi_PictureComp50_Click);
            // 
            // mi_PictureComp45
            // 
            this.mi_PictureComp45.Name = "mi_PictureComp45";
            this.mi_PictureComp45.Size = new System.Drawing.Size(92, 22);
            this.mi_PictureComp45.Text = "45";
            this.mi_PictureComp45.Click += new System.EventHandler(this.mi_PictureComp45_Click);
            // 
            // mi_PictureComp40
            // 
            this.mi_PictureComp40.Name = "mi_PictureComp40";
            this.mi_PictureComp40.Size = new System.Drawing.Size(92, 22);
            this.mi_PictureComp40.Text = "40";
            this.mi_PictureComp40.Click += new System.EventHandler(this.mi_PictureComp40_Click);
            // 
            // mi_PictureComp35
            // 
            this.mi_PictureComp35.Name = "mi_PictureComp35";
            this.mi_PictureComp35.Size = new System.Drawing.Size(92, 22);
            this.mi_PictureComp35.Text = "35";
            this.mi_PictureComp35.Click += new System.EventHandler(this.mi_PictureComp35_Click);
            // 
            // mi_PictureComp30
            // 
            this.mi_PictureComp30.Name = "mi_PictureComp30";
            this.mi_PictureComp30.Size = new System.Drawing.Size(92, 22);
            this.mi_PictureComp30.Text = "30";
            this.mi_PictureComp30.Click += new System.EventHandler(this.mi_PictureComp30_Click);
            // 
            // mi_PictureComp25
            // 
            this.mi_PictureComp25.Name = "mi_PictureComp25";
            this.mi_PictureComp25.Size = new System.Drawing.Size(92, 22);
            this.mi_PictureComp25.Text = "25";
            this.mi_PictureComp25.Click += new System.EventHandler(this.mi_PictureComp25_Click);
            // 
            // mi_PictureComp20
            // 
            this.mi_PictureComp20.Name = "mi_PictureComp20";
            this.mi_PictureComp20.Size = new System.Drawing.Size(92, 22);
            this.mi_PictureComp20.Text = "20";
            this.mi_PictureComp20.Click += new System.EventHandler(this.mi_PictureComp20_Click);
            // 
            // mi_PictureComp15
            // 
            this.mi_PictureComp15.Name = "mi_PictureComp15";
            this.mi_PictureComp15.Size = new System.Drawing.Size(92, 22);
            this.mi_PictureComp15.Text = "15";
            this.mi_PictureComp15.Click += new System.EventHandler(this.mi_PictureComp15_Click);
            // 
            // mi_PictureComp10
            // 
            this.mi_PictureComp10.Name = "mi_PictureComp10";
            this.mi_PictureComp10.Size = new System.Drawing.Size(92, 22);
            this.mi_PictureComp10.Text = "10";
            this.mi_PictureComp10.Click += new System.EventHandler(this.mi_PictureComp10_Click);
            // 
            // mi_PictureComp5
            // 
            this.mi_PictureComp5.Name = "mi_PictureComp5";
            this.mi_PictureComp5.Size = new System.Drawing.Size(92, 22);
            this.mi_PictureComp5.Text = "5";
            this.mi_PictureComp5.Click += new System.EventHandler(this.mi_PictureComp5_Click);
            // 
            // ablageformatToolStripMenuItem
            // 
            this.ablageformatToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tIFFToolStripMenuItem1,
            this.jPGToolStripMenuItem1,
            this.pNGToolStripMenuItem1,
            this.bildPDFToolStripMenuItem,
            this.bildPDFAToolStripMenuItem,
            this.textUndBildPdfToolStripMenuItem,
            this.textUndBildPDFAToolStripMenuItem1});
            this.ablageformatToolStripMenuItem.Name = "ablageformatToolStripMenuItem";
            this.ablageformatToolStripMenuItem.Size = new System.Drawing.Size(194, 22);
            this.ablageformatToolStripMenuItem.Text = "Speicherformat";
            this.ablageformatToolStripMenuItem.Visible = false;
            // 
            // tIFFToolStripMenuItem1
            // 
            this.tIFFToolStripMenuItem1.Name = "tIFFToolStripMenuItem1";
            this.tIFFToolStripMenuItem1.Size = new System.Drawing.Size(188, 22);
            this.tIFFToolStripMenuItem1.Text = _tif;
            this.tIFFToolStripMenuItem1.Click += new System.EventHandler(this.tIFFToolStripMenuItem1_Click);
            // 
            // jPGToolStripMenuItem1
            // 
            this.jPGToolStripMenuItem1.Name = "jPGToolStripMenuItem1";
            this.jPGToolStripMenuItem1.Size = new System.Drawing.Size(188, 22);
            this.jPGToolStripMenuItem1.Text = _jpg;
            this.jPGToolStripMenuItem1.Click += new System.EventHandler(this.jPGToolStripMenuItem1_Click);
            // 
            // pNGToolStripMenuItem1
            // 
            this.pNGToolStripMenuItem1.Name = "pNGToolStripMenuItem1";
            this.pNGToolStripMenuItem1.Size = new System.Drawing.Size(188, 22);
            this.pNGToolStripMenuItem1.Text = _png;
            this.pNGToolStripMenuItem1.Click += new System.EventHandler(this.pNGToolStripMenuItem1_Click);
            // 
            // bildPDFToolStripMenuItem
            // 
            this.bildPDFToolStripMenuItem.Name = "bildPDFToolStripMenuItem";
            this.bildPDFToolStripMenuItem.Size = new System.Drawing.Size(188, 22);
            this.bildPDFToolStripMenuItem.Text = "Bild -PDF";
            this.bildPDFToolStripMenuItem.Click += new System.EventHandler(this.bildPDFToolStripMenuItem_Click);
            // 
            // bildPDFAToolStripMenuItem
            // 
            this.bildPDFAToolStripMenuItem.Name = "bildPDFAToolStripMenuItem";
            this.bildPDFAToolStripMenuItem.Size = new System.Drawing.Size(188, 22);
            this.bildPDFAToolStripMenuItem.Text = "Bild - PDF/A";
            this.bildPDFAToolStripMenuItem.Click += new System.EventHandler(this.bildPDFAToolStripMenuItem_Click);
            // 
            // textUndBildPdfToolStripMenuItem
            // 
            this.textUndBildPdfToolStripMenuItem.Name = "textUndBildPdfToolStripMenuItem";
            this.textUndBildPdfToolStripMenuItem.Size = new System.Drawing.Size(188, 22);
            this.textUndBildPdfToolStripMenuItem.Text = "Text und Bild - PDF";
            this.textUndBildPdfToolStripMenuItem.Click += new System.EventHandler(this.textUndBildPDFToolStripMenuItem_Click);
            // 
            // textUndBildPDFAToolStripMenuItem1
            // 
            this.textUndBildPDFAToolStripMenuItem1.Name = "textUndBildPDFAToolStripMenuItem1";
            this.textUndBildPDFAToolStripMenuItem1.Size = new System.Drawing.Size(188, 22);
            this.textUndBildPDFAToolStripMenuItem1.Text = "Text und Bild - PDF/A";
            this.textUndBildPDFAToolStripMenuItem1.Click += new System.EventHandler(this.textUndBildPDFAToolStripMenuItem1_Click);
            // 
            // beimNächstenScanToolStripMenuItem
            // 
            this.beimNächstenScanToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this._miShowPreScanWindowStrip,
            this.miEinzugJa,
            this.toolStripSeparator8,
            this.miBeidseitigScannenToolStrip,
            this.miMehrSeitenScantoolStrip,
            this.miMehrereScannsInEinDokumentToolStrip,
            this.toolStripSeparator10,
            this.miScanSwToolStrip,
            this.miScanGrauToolStrip,
            this.miScanFarbig1ToolStrip,
            this.miScanFarbig2ToolStrip,
            this.toolStripSeparator13,
            this.miBildUm90GradDrehenToolStrip,
            this.miBildUm180GradDrehenToolStrip,
            this.toolStripSeparator18,
            this.miAutomatischDenKontrastAnpassenToolStrip,
            this.miAutomatischeAnpassungDerGroesseToolStrip,
            this.miAutomatischRauschenEntfernenToolStrip,
            this.miAutomatischSchwarzeRaenderEntfernenToolStrip,
            this.automatischeRotationDesScannersNutzenToolStripMenuItem,
            this.miAutomatischGeraderueckenToolStrip,
            this.toolStripSeparator25,
            this.mi_UseEzTwainScan});
            this.beimNächstenScanToolStripMenuItem.Name = "beimNächstenScanToolStripMenuItem";
            this.beimNächstenScanToolStripMenuItem.Size = new System.Drawing.Size(194, 22);
            this.beimNächstenScanToolStripMenuItem.Text = "Beim nächsten Scan";
            // 
            // _miShowPreScanWindowStrip
            // 
            this._miShowPreScanWindowStrip.Image = ((System.Drawing.Image)(resources.GetObject("_miShowPreScanWindowStrip.Image")));
            this._miShowPreScanWindowStrip.Name = "_miShowPreScanWindowStrip";
            this._miShowPreScanWindowStrip.Size = new System.Drawing.Size(379, 22);
            this._miShowPreScanWindowStrip.Text = "Twaindialog vor dem Scan angezeigen, aktuell inaktiv.";
            this._miShowPreScanWindowStrip.Click += new System.EventHandler(this._miShowPreScanWindowStrip_Click);
            // 
            // miEinzugJa
            // 
            this.miEinzugJa.Checked = true;
            this.miEinzugJa.CheckOnClick = true;
            this.miEinzugJa.CheckState = System.Windows.Forms.CheckState.Checked;
            this.miEinzugJa.Name = "miEinzugJa";
            this.miEinzugJa.Size = new System.Drawing.Size(379, 22);
            this.miEinzugJa.Text = "Einzug des Scanners benutzen";
            this.miEinzugJa.Click += new System.EventHandler(this.miEinzugJa_Click);
            // 
            // toolStripSeparator8
            // 
            this.toolStripSeparator8.Name = "toolStripSeparator8";
            this.toolStripSeparator8.Size = new System.Drawing.Size(376, 6);
            // 
            // miBeidseitigScannenToolStrip
            // 
            this.miBeidseitigScannenToolStrip.Name = "miBeidseitigScannenToolStrip";
            this.miBeidseitigScannenToolStrip.Size = new System.Drawing.Size(379, 22);
            this.miBeidseitigScannenToolStrip.Text = "Beidseitig scannen";
            this.miBeidseitigScannenToolStrip.Click += new System.EventHandler(this.miBeidseitigScannenToolStrip_Click);
            // 
            // miMehrSeitenScantoolStrip
            // 
            this.miMehrSeitenScantoolStrip.Checked = true;
            this.miMehrSeitenScantoolStrip.CheckState = System.Windows.Forms.CheckState.Checked;
            this.miMehrSeitenScantoolStrip.Name = "miMehrSeitenScantoolStrip";
            this.miMehrSeitenScantoolStrip.Size = new System.Drawing.Size(379, 22);
            this.miMehrSeitenScantoolStrip.Text = "Mehrere Seiten je Scan zulassen";
            this.miMehrSeitenScantoolStrip.Click += new System.EventHandler(this.miMehrSeitenScantoolStrip_Click);
            // 
            // miMehrereScannsInEinDokumentToolStrip
            // 
            this.miMehrereScannsInEinDokumentToolStrip.Checked = true;
            this.miMehrereScannsInEinDokumentToolStrip.CheckState = System.Windows.Forms.CheckState.Checked;
            this.miMehrereScannsInEinDokumentToolStrip.Name = "miMehrereScannsInEinDokumentToolStrip";
            this.miMehrereScannsInEinDokumentToolStrip.Size = new System.Drawing.Size(379, 22);
            this.miMehrereScannsInEinDokumentToolStrip.Text = "Mehrere Scans in ein Dokument";
            this.miMehrereScannsInEinDokumentToolStrip.Click += new System.EventHandler(this.miMehrereScannsInEinDokumentToolStrip_Click);
            // 
            // toolStripSeparator10
            // 
            this.toolStripSeparator10.Name = "toolStripSeparator10";
            this.toolStripSeparator10.Size = new System.Drawing.Size(376, 6);
            // 
            // miScanSwToolStrip
            // 
            this.miScanSwToolStrip.Name = "miScanSwToolStrip";
            this.miScanSwToolStrip.Size = new System.Drawing.Size(379, 22);
            this.miScanSwToolStrip.Text = "Schwarz / Weiß";
            this.miScanSwToolStrip.Click += new System.EventHandler(this.miScanSwToolStrip_Click);
            // 
            // miScanGrauToolStrip
            // 
            this.miScanGrauToolStrip.Checked = true;
            this.miScanGrauToolStrip.CheckState = System.Windows.Forms.CheckState.Checked;
            this.miScanGrauToolStrip.Name = "miScanGrauToolStrip";
            this.miScanGrauToolStrip.Size = new System.Drawing.Size(379, 22);
            this.miScanGrauToolStrip.Text = "Graustufen";
            this.miScanGrauToolStrip.Click += new System.EventHandler(this.miScanGrauToolStrip_Click);
            // 
            // miScanFarbig1ToolStrip
            // 
            this.miScanFarbig1ToolStrip.Name = "miScanFarbig1ToolStrip";
            this.miScanFarbig1ToolStrip.Size = new System.Drawing.Size(379, 22);
            this.miScanFarbig1ToolStrip.Text = "Farbe 8 Bit = 256 Farben/ 16 Bit = 65536 Farben z.Z. inaktiv";
            this.miScanFarbig1ToolStrip.Visible = false;
            this.miScanFarbig1ToolStrip.Click += new System.EventHandler(this.miScanFarbig1ToolStrip_Click);
            // 
            // miScanFarbig2ToolStrip
            // 
            this.miScanFarbig2ToolStrip.Name = "miScanFarbig2ToolStrip";
            this.miScanFarbig2ToolStrip.Size = new System.Drawing.Size(379, 22);
            this.miScanFarbig2ToolStrip.Text = "Farbe";
            this.miScanFarbig2ToolStrip.Click += new System.EventHandler(this.miScanFarbig2ToolStrip_Click);
            // 
            // toolStripSeparator13
            // 
            this.toolStripSeparator13.Name = "toolStripSeparator13";
            this.toolStripSeparator13.Size = new System.Drawing.Size(376, 6);
            // 
            // miBildUm90GradDrehenToolStrip
            // 
            this.miBildUm90GradDrehenToolStrip.Name = "miBildUm90GradDrehenToolStrip";
            this.miBildUm90GradDrehenToolStrip.Size = new System.Drawing.Size(379, 22);
            this.miBildUm90GradDrehenToolStrip.Text = "Ergebnis um 90 Grad nach rechts drehen";
            this.miBildUm90GradDrehenToolStrip.Click += new System.EventHandler(this.miBildUm90GradDrehenToolStrip_Click);
            // 
            // miBildUm180GradDrehenToolStrip
            // 
            this.miBildUm180GradDrehenToolStrip.Name = "miBildUm180GradDrehenToolStrip";
            this.miBildUm180GradDrehenToolStrip.Size = new System.Drawing.Size(379, 22);
            this.miBildUm180GradDrehenToolStrip.Text = "Ergebnis um 180 Grad drehen";
            this.miBildUm180GradDrehenToolStrip.Click += new System.EventHandler(this.miBildUm180GradDrehenToolStrip_Click);
            // 
            // toolStripSeparator18
            // 
            this.toolStripSeparator18.Name = "toolStripSeparator18";
            this.toolStripSeparator18.Size = new System.Drawing.Size(376, 6);
            // 
            // miAutomatischDenKontrastAnpassenToolStrip
            // 
            this.miAutomatischDenKontrastAnpassenToolStrip.Name = "miAutomatischDenKontrastAnpassenToolStrip";
            this.miAutomatischDenKontrastAnpassenToolStrip.Size = new System.Drawing.Size(379, 22);
            this.miAutomatischDenKontrastAnpassenToolStrip.Text = "Automatisch Kontrast optimieren";
            this.miAutomatischDenKontrastAnpassenToolStrip.Click += new System.EventHandler(this.miAutomatischDenKontrastAnpassenToolStrip_Click);
            // 
            // miAutomatischeAnpassungDerGroesseToolStrip
            // 
            this.miAutomatischeAnpassungDerGroesseToolStrip.Checked = true;
            this.miAutomatischeAnpassungDerGroesseToolStrip.CheckState = System.Windows.Forms.CheckState.Checked;
            this.miAutomatischeAnpassungDerGroesseToolStrip.Name = "miAutomatischeAnpassungDerGroesseToolStrip";
            this.miAutomatischeAnpassungDerGroesseToolStrip.Size = new System.Drawing.Size(379, 22);
            this.miAutomatischeAnpassungDerGroesseToolStrip.Text = "Automatisch Größe anpassen";
            this.miAutomatischeAnpassungDerGroesseToolStrip.Click += new System.EventHandler(this.miAutomatischeAnpassungDerGroesseToolStrip_Click);
            // 
            // miAutomatischRauschenEntfernenToolStrip
            // 
            this.miAutomatischRauschenEntfernenToolStrip.Name = "miAutomatischRauschenEntfernenToolStrip";
            this.miAutomatischRauschenEntfernenToolStrip.Size = new System.Drawing.Size(379, 22);
            this.miAutomatischRauschenEntfernenToolStrip.Text = "Automatisch Rauschen entfernen z.Z. inaktiv";
            this.miAutomatischRauschenEntfernenToolStrip.Visible = false;
            this.miAutomatischRauschenEntfernenToolStrip.Click += new System.EventHandler(this.miAutomatischRauschenEntfernenToolStrip_Click);
            // 
            // miAutomatischSchwarzeRaenderEntfernenToolStrip
            // 
            this.miAutomatischSchwarzeRaenderEntfernenToolStrip.Name = "miAutomatischSchwarzeRaenderEntfernenToolStrip";
            this.miAutomatischSchwarzeRaenderEntfernenToolStrip.Size = new System.Drawing.Size(379, 22);
            this.miAutomatischSchwarzeRaenderEntfernenToolStrip.Text = "Automatisch schwarze Ränder entfernen z.Z. inaktiv";
            this.miAutomatischSchwarzeRaenderEntfernenToolStrip.Visible = false;
            this.miAutomatischSchwarzeRaenderEntfernenToolStrip.Click += new System.EventHandler(this.miAutomatischSchwarzeRaenderEntfernenToolStrip_Click);
            // 
            // automatischeRotationDesScannersNutzenToolStripMenuItem
            // 
            this.automatischeRotationDesScannersNutzenToolStripMenuItem.Name = "automatischeRotationDesScannersNutzenToolStripMenuItem";
            this.automatischeRotationDesScannersNutzenToolStripMenuItem.Size = new System.Drawing.Size(379, 22);
            this.automatischeRotationDesScannersNutzenToolStripMenuItem.Text = "Automatische Rotation des Scanners nutzen z.Z. inaktiv";
            this.automatischeRotationDesScannersNutzenToolStripMenuItem.Visible = false;
            this.automatischeRotationDesScannersNutzenToolStripMenuItem.Click += new System.EventHandler(this.automatischeRotationDesScannersNutzenToolStripMenuItem_Click);
            // 
            // miAutomatischGeraderueckenToolStrip
            // 
            this.miAutomatischGeraderueckenToolStrip.Name = "miAutomatischGeraderueckenToolStrip";
            this.miAutomatischGeraderueckenToolStrip.Size = new System.Drawing.Size(379, 22);
            this.miAutomatischGeraderueckenToolStrip.Text = "Automatisch Geradedrehen z.Z. deaktiviert";
            this.miAutomatischGeraderueckenToolStrip.Visible = false;
            this.miAutomatischGeraderueckenToolStrip.Click += new System.EventHandler(this.miAutomatischGeraderueckenToolStrip_Click);
            // 
            // toolStripSeparator25
            // 
            this.toolStripSeparator25.Name = "toolStripSeparator25";
            this.toolStripSeparator25.Size = new System.Drawing.Size(376, 6);
            // 
            // mi_UseEzTwainScan
            // 
            this.mi_UseEzTwainScan.CheckOnClick = true;
            this.mi_UseEzTwainScan.Name = "mi_UseEzTwainScan";
            this.mi_UseEzTwainScan.Size = new System.Drawing.Size(379, 22);
            this.mi_UseEzTwainScan.Text = "Alternatives Twainmodul nutzen";
            this.mi_UseEzTwainScan.Click += new System.EventHandler(this.mi_UseEzTwainScan_Click);
            // 
            // miInfo
            // 
            this.miInfo.Name = "miInfo";
            this.miInfo.Size = new System.Drawing.Size(24, 21);
            this.miInfo.Text = "&?";
            this.miInfo.Click += new System.EventHandler(this.miInfo_Click);
            // 
            // gdViewer1
            // 
            this.gdViewer1.AllowDrop = true;
            this.gdViewer1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.gdViewer1.AnimateGIF = false;
            this.gdViewer1.BackColor = System.Drawing.Color.Black;
            this.gdViewer1.BackgroundImage = null;
            this.gdViewer1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
            this.gdViewer1.ContinuousViewMode = true;
            this.gdViewer1.Cursor = System.Windows.Forms.Cursors.Default;
            this.gdViewer1.DisplayQuality = GdPicture.DisplayQuality.DisplayQualityAutomatic;
            this.gdViewer1.DisplayQualityAuto = false;
            this.gdViewer1.DocumentAlignment = GdPicture.ViewerDocumentAlignment.DocumentAlignmentCenter;
            this.gdViewer1.DocumentPosition = GdPicture.ViewerDocumentPosition.DocumentPositionMiddleCenter;
            this.gdViewer1.EnableMenu = true;
            this.gdViewer1.EnableMouseWheel = true;
            this.gdViewer1.ForceScrollBars = false;
            this.gdViewer1.ForceTemporaryModeForImage = false;
            this.gdViewer1.ForceTemporaryModeForPDF = false;
            this.gdViewer1.ForeColor = System.Drawing.Color.Black;
            this.gdViewer1.Gamma = 1F;
            this.gdViewer1.IgnoreDocumentResolution = false;
            this.gdViewer1.KeepDocumentPosition = false;
            this.gdViewer1.Location = new System.Drawing.Point(202, 50);
            this.gdViewer1.LockViewer = false;
            this.gdViewer1.MouseButtonForMouseMode = GdPicture.MouseButton.MouseButtonLeft;
            this.gdViewer1.MouseMode = GdPicture.ViewerMouseMode.MouseModePan;
            this.gdViewer1.MouseWheelMode = GdPicture.ViewerMouseWheelMode.MouseWheelModeZoom;
            this.gdViewer1.Name = "gdViewer1";
            this.gdViewer1.OptimizeDrawingSpeed = false;
            this.gdViewer1.PdfDisplayFormField = true;
            this.gdViewer1.PDFShowDialogForPassword = true;
            this.gdViewer1.RectBorderColor = System.Drawing.Color.Black;
            this.gdViewer1.RectBorderSize = 1;
            this.gdViewer1.RectIsEditable = true;
            this.gdViewer1.ScrollBars = true;
            this.gdViewer1.ScrollLargeChange = ((short)(50));
            this.gdViewer1.ScrollSmallChange = ((short)(1));
            this.gdViewer1.SilentMode = false;
            this.gdViewer1.Size = new System.Drawing.Size(432, 436);
            this.gdViewer1.TabIndex = 1;
            this.gdViewer1.Zoom = 1;
            this.gdViewer1.ZoomCenterAtMousePosition = false;
            this.gdViewer1.ZoomMode = GdPicture.ViewerZoomMode.ZoomMode100;
            this.gdViewer1.ZoomStep = 25;
            // 
            // listView1
            // 
            this.listView1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)));
            this.listView1.Location = new System.Drawing.Point(0, 50);
            this.listView1.Name = "listView1";
            this.listView1.Size = new System.Drawing.Size(203, 441);
            this.listView1.TabIndex = 4;
            this.listView1.UseCompatibleStateImageBehavior = false;
            // 
            // imageList1
            // 
            this.imageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
            this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            // 
            // statustext
            // 
            this.statustext.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.statustext.BackColor = System.Drawing.SystemColors.InactiveBorder;
            this.statustext.Location = new System.Drawing.Point(0, 486);
            this.statustext.Name = "statustext";
            this.statustext.ReadOnly = true;
            this.statustext.Size = new System.Drawing.Size(684, 20);
            this.statustext.TabIndex = 5;
            this.statustext.TabStop = false;
            // 
            // toolStripContainer1
            // 
            this.toolStripContainer1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            // 
            // toolStripContainer1.ContentPanel
            // 
            this.toolStripContainer1.ContentPanel.Size = new System.Drawing.Size(637, 0);
            this.toolStripContainer1.Location = new System.Drawing.Point(0, 25);
            this.toolStripContainer1.Name = "toolStripContainer1";
            this.toolStripContainer1.Size = new System.Drawing.Size(637, 25);
            this.toolStripContainer1.TabIndex = 6;
            this.toolStripContainer1.Text = "toolStripContainer1";
            // 
            // toolStripContainer1.TopToolStripPanel
            // 
            this.toolStripContainer1.TopToolStripPanel.Controls.Add(this.toolStrip1);
            // 
            // toolStrip1
            // 
            this.toolStrip1.Dock = System.Windows.Forms.DockStyle.None;
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnSource,
            this.toolStripSeparator5,
            this.cboTyp,
            this.btnScan,
            this.toolStripSeparator3,
            this.btnAblage,
            this.btnAblageSplit,
            this.toolStripSeparator11,
            this.btnFirst,
            this.btnbefore,
            this.btnNext,
            this.btnLast,
            this.toolStripSeparator22,
            this.btnPlus,
            this.btnMinus,
            this.btnPage,
            this.toolStripSeparator4,
            this.btnUp,
            this.btnDown,
            this.btnDelActPage,
            this.toolStripSeparator24,
            this.btn2Grey,
            this.btn2SW,
            this.toolStripSeparator17,
            this.btnAutodrew,
            this.bnRotateRight90,
            this.btnRotate180,
            this.toolStripSeparator23,
            this.btnShowTwainPreScanOptions,
            this.toolStripSeparator12,
            this.btnPDFA,
            this.btnText,
            this.btnOpen,
            this.btn90Right});
            this.toolStrip1.Location = new System.Drawing.Point(3, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(615, 25);
            this.toolStrip1.TabIndex = 0;
            // 
            // btnSource
            // 
            this.btnSource.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnSource.Image = ((System.Drawing.Image)(resources.GetObject("btnSource.Image")));
            this.btnSource.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnSource.Name = "btnSource";
            this.btnSource.Size = new System.Drawing.Size(23, 22);
            this.btnSource.Text = "Scanner &Quelle wählen";
            this.btnSource.Click += new System.EventHandler(this.btnSource_Click);
            // 
            // toolStripSeparator5
            // 
            this.toolStripSeparator5.Name = "toolStripSeparator5";
            this.toolStripSeparator5.Size = new System.Drawing.Size(6, 25);
            // 
            // cboTyp
            // 
            this.cboTyp.BackColor = System.Drawing.SystemColors.Window;
            this.cboTyp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboTyp.Name = "cboTyp";
            this.cboTyp.Size = new System.Drawing.Size(104, 25);
            this.cboTyp.ToolTipText = "Format in dem gespeichert wird";
            this.cboTyp.SelectedIndexChanged += new System.EventHandler(this.cboTyp_SelectedIndexChanged);
            // 
            // btnScan
            // 
            this.btnScan.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnScan.Image = ((System.Drawing.Image)(resources.GetObject("btnScan.Image")));
            this.btnScan.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnScan.Name = "btnScan";
            this.btnScan.Size = new System.Drawing.Size(23, 22);
            this.btnScan.Text = "&Scannen";
            this.btnScan.Click += new System.EventHandler(this.btnScan_Click);
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(6, 25);
            // 
            // btnAblage
            // 
            this.btnAblage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnAblage.Image = ((System.Drawing.Image)(resources.GetObject("btnAblage.Image")));
            this.btnAblage.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnAblage.Name = "btnAblage";
            this.btnAblage.Size = new System.Drawing.Size(23, 24);
            this.btnAblage.Text = "Speichern in &braraVio und Beenden der Anwendung";
            this.btnAblage.Visible = false;
            this.btnAblage.Click += new System.EventHandler(this.btnAblage_Click);
            // 
            // btnAblageSplit
            // 
            this.btnAblageSplit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnAblageSplit.DropDownButtonWidth = 8;
            this.btnAblageSplit.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.internToolStripMenuItem,
            this.externToolStripMenuItem});
            this.btnAblageSplit.Image = global::braraVio.AddOns.Dms.DirectScan.GuiLibrary.Properties.Resources.SpeichernInOrg256;
            this.btnAblageSplit.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.btnAblageSplit.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnAblageSplit.Name = "btnAblageSplit";
            this.btnAblageSplit.Size = new System.Drawing.Size(29, 22);
            this.btnAblageSplit.Text = "Auswahl Speicherort des Dokumentes";
            this.btnAblageSplit.ButtonClick += new System.EventHandler(this.btnAblageSplit_ButtonClick);
            // 
            // internToolStripMenuItem
            // 
            this.internToolStripMenuItem.Name = "internToolStripMenuItem";
            this.internToolStripMenuItem.Size = new System.Drawing.Size(160, 22);
            this.internToolStripMenuItem.Text = "intern speichern";
            this.internToolStripMenuItem.ToolTipText = "Speichern intern in braraVio und Beenden der Anwendung";
            this.internToolStripMenuItem.Click += new System.EventHandler(this.internToolStripMenuItem_Click);
            // 
            // externToolStripMenuItem
            // 
            this.externToolStripMenuItem.Name = "externToolStripMenuItem";
            this.externToolStripMenuItem.Size = new System.Drawing.Size(160, 22);
            this.externToolStripMenuItem.Text = "extern speichern";
            this.externToolStripMenuItem.ToolTipText = "Speichern als Link in braraVio und Beenden der Anwendung";
            this.externToolStripMenuItem.Click += new System.EventHandler(this.externToolStripMenuItem_Click);
            // 
            // toolStripSeparator11
            // 
            this.toolStripSeparator11.Name = "toolStripSeparator11";
            this.toolStripSeparator11.Size = new System.Drawing.Size(6, 25);
            // 
            // btnFirst
            // 
            this.btnFirst.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnFirst.Image = ((System.Drawing.Image)(resources.GetObject("btnFirst.Image")));
            this.btnFirst.ImageTransparentColor = System.Drawing.Color.LightGray;
            this.btnFirst.Name = "btnFirst";
            this.btnFirst.Size = new System.Drawing.Size(23, 22);
            this.btnFirst.Text = "Ansicht erste Seite";
            this.btnFirst.Click += new System.EventHandler(this.btnFirst_Click);
            // 
            // btnbefore
            // 
            this.btnbefore.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnbefore.Image = ((System.Drawing.Image)(resources.GetObject("btnbefore.Image")));
            this.btnbefore.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnbefore.Name = "btnbefore";
            this.btnbefore.Size = new System.Drawing.Size(23, 22);
            this.btnbefore.Text = "Ansicht vorherige Seite";
            this.btnbefore.Click += new System.EventHandler(this.btnbefore_Click);
            // 
            // btnNext
            // 
            this.btnNext.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnNext.Image = ((System.Drawing.Image)(resources.GetObject("btnNext.Image")));
            this.btnNext.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnNext.Name = "btnNext";
            this.btnNext.Size = new System.Drawing.Size(23, 22);
            this.btnNext.Text = "Ansicht nächste Seite";
            this.btnNext.Click += new System.EventHandler(this.btnNext_Click);
            // 
            // btnLast
            // 
            this.btnLast.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnLast.Image = ((System.Drawing.Image)(resources.GetObject("btnLast.Image")));
            this.btnLast.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnLast.Name = "btnLast";
            this.btnLast.Size = new System.Drawing.Size(23, 22);
            this.btnLast.Text = "Ansicht letzte Seite";
            this.btnLast.Click += new System.EventHandler(this.btnLast_Click);
            // 
            // toolStripSeparator22
            // 
            this.toolStripSeparator22.Name = "toolStripSeparator22";
            this.toolStripSeparator22.Size = new System.Drawing.Size(6, 25);
            // 
            // btnPlus
            // 
            this.btnPlus.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnPlus.Image = ((System.Drawing.Image)(resources.GetObject("btnPlus.Image")));
            this.btnPlus.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnPlus.Name = "btnPlus";
            this.btnPlus.Size = new System.Drawing.Size(23, 22);
            this.btnPlus.Text = "Ansicht vergrößern";
            this.btnPlus.Click += new System.EventHandler(this.btnPlus_Click);
            // 
            // btnMinus
            // 
            this.btnMinus.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnMinus.Image = ((System.Drawing.Image)(resources.GetObject("btnMinus.Image")));
            this.btnMinus.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnMinus.Name = "btnMinus";
            this.btnMinus.Size = new System.Drawing.Size(23, 22);
            this.btnMinus.Text = "Ansicht verkleinern";
            this.btnMinus.Click += new System.EventHandler(this.btnMinus_Click);
            // 
            // btnPage
            // 
            this.btnPage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnPage.Image = ((System.Drawing.Image)(resources.GetObject("btnPage.Image")));
            this.btnPage.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnPage.Name = "btnPage";
            this.btnPage.Size = new System.Drawing.Size(23, 22);
            this.btnPage.Text = "Ansicht ganze Seite";
            this.btnPage.Click += new System.EventHandler(this.btnPage_Click);
            // 
            // toolStripSeparator4
            // 
            this.toolStripSeparator4.Name = "toolStripSeparator4";
            this.toolStripSeparator4.Size = new System.Drawing.Size(6, 25);
            // 
            // btnUp
            // 
            this.btnUp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnUp.Image = ((System.Drawing.Image)(resources.GetObject("btnUp.Image")));
            this.btnUp.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnUp.Name = "btnUp";
            this.btnUp.Size = new System.Drawing.Size(23, 22);
            this.btnUp.Text = "Seite nach vorn verschieben";
            this.btnUp.Click += new System.EventHandler(this.btnUp_Click);
            // 
            // btnDown
            // 
            this.btnDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnDown.Image = ((System.Drawing.Image)(resources.GetObject("btnDown.Image")));
            this.btnDown.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnDown.Name = "btnDown";
            this.btnDown.Size = new System.Drawing.Size(23, 22);
            this.btnDown.Text = "Seite nach hinten verschieben";
            this.btnDown.Click += new System.EventHandler(this.btnDown_Click);
            // 
            // btnDelActPage
            // 
            this.btnDelActPage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnDelActPage.Image = ((System.Drawing.Image)(resources.GetObject("btnDelActPage.Image")));
            this.btnDelActPage.ImageTransparentColor = System.Drawing.Color.SkyBlue;
            this.btnDelActPage.Name = "btnDelActPage";
            this.btnDelActPage.Size = new System.Drawing.Size(23, 22);
            this.btnDelActPage.Text = "Seite &entfernen";
            this.btnDelActPage.Click += new System.EventHandler(this.btnDelActPage_Click);
            // 
            // toolStripSeparator24
            // 
            this.toolStripSeparator24.Name = "toolStripSeparator24";
            this.toolStripSeparator24.Size = new System.Drawing.Size(6, 25);
            // 
            // btn2Grey
            // 
            this.btn2Grey.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btn2Grey.Image = ((System.Drawing.Image)(resources.GetObject("btn2Grey.Image")));
            this.btn2Grey.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btn2Grey.Name = "btn2Grey";
            this.btn2Grey.Size = new System.Drawing.Size(23, 22);
            this.btn2Grey.Text = "Seite nach Graustufen umwandeln";
            this.btn2Grey.Click += new System.EventHandler(this.btn2Grey_Click);
            // 
            // btn2SW
            // 
            this.btn2SW.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btn2SW.Image = ((System.Drawing.Image)(resources.GetObject("btn2SW.Image")));
            this.btn2SW.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btn2SW.Name = "btn2SW";
            this.btn2SW.Size = new System.Drawing.Size(23, 22);
            this.btn2SW.Text = "Seite nach Schwarz/Weiß umwandeln";
            this.btn2SW.Click += new System.EventHandler(this.btn2SW_Click);
            // 
            // toolStripSeparator17
            // 
            this.toolStripSeparator17.Name = "toolStripSeparator17";
            this.toolStripSeparator17.Size = new System.Drawing.Size(6, 25);
            // 
            // btnAutodrew
            // 
            this.btnAutodrew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnAutodrew.Image = ((System.Drawing.Image)(resources.GetObject("btnAutodrew.Image")));
            this.btnAutodrew.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnAutodrew.Name = "btnAutodrew";
            this.btnAutodrew.Size = new System.Drawing.Size(23, 22);
            this.btnAutodrew.Text = "Seite &geradedrehen";
            this.btnAutodrew.Click += new System.EventHandler(this.btnAutodrew_Click);
            // 
            // bnRotateRight90
            // 
            this.bnRotateRight90.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.bnRotateRight90.Image = ((System.Drawing.Image)(resources.GetObject("bnRotateRight90.Image")));
            this.bnRotateRight90.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.bnRotateRight90.Name = "bnRotateRight90";
            this.bnRotateRight90.Size = new System.Drawing.Size(23, 22);
            this.bnRotateRight90.Text = "Seite 90 Grad nach Rechts drehen";
            this.bnRotateRight90.Click += new System.EventHandler(this.bnRotateRight90_Click);
            // 
            // btnRotate180
            // 
            this.btnRotate180.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnRotate180.Image = ((System.Drawing.Image)(resources.GetObject("btnRotate180.Image")));
            this.btnRotate180.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnRotate180.Name = "btnRotate180";
            this.btnRotate180.Size = new System.Drawing.Size(23, 22);
            this.btnRotate180.Text = "Seite 180 Grad drehen";
            this.btnRotate180.Click += new System.EventHandler(this.btnRotate180_Click);
            // 
            // toolStripSeparator23
            // 
            this.toolStripSeparator23.Name = "toolStripSeparator23";
            this.toolStripSeparator23.Size = new System.Drawing.Size(6, 25);
            // 
            // btnShowTwainPreScanOptions
            // 
            this.btnShowTwainPreScanOptions.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnShowTwainPreScanOptions.Image = ((System.Drawing.Image)(resources.GetObject("btnShowTwainPreScanOptions.Image")));
            this.btnShowTwainPreScanOptions.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnShowTwainPreScanOptions.Name = "btnShowTwainPreScanOptions";
            this.btnShowTwainPreScanOptions.Size = new System.Drawing.Size(23, 22);
            this.btnShowTwainPreScanOptions.Text = "&Twaindialog vor dem Scan angezeigen, aktuell inaktiv.";
            this.btnShowTwainPreScanOptions.Click += new System.EventHandler(this.btnShowTwainPreScanOptions_Click);
            // 
            // toolStripSeparator12
            // 
            this.toolStripSeparator12.Name = "toolStripSeparator12";
            this.toolStripSeparator12.Size = new System.Drawing.Size(6, 25);
            // 
            // btnPDFA
            // 
            this.btnPDFA.AutoSize = false;
            this.btnPDFA.Checked = true;
            this.btnPDFA.CheckState = System.Windows.Forms.CheckState.Checked;
            this.btnPDFA.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnPDFA.Name = "btnPDFA";
            this.btnPDFA.Size = new System.Drawing.Size(57, 22);
            this.btnPDFA.Text = "&PDF/A";
            this.btnPDFA.Visible = false;
            this.btnPDFA.Click += new System.EventHandler(this.btnPDFA_Click);
            // 
            // btnText
            // 
            this.btnText.AutoSize = false;
            this.btnText.Checked = true;
            this.btnText.CheckState = System.Windows.Forms.CheckState.Checked;
            this.btnText.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnText.Name = "btnText";
            this.btnText.Size = new System.Drawing.Size(57, 22);
            this.btnText.Text = "mit &Text";
            this.btnText.Visible = false;
            this.btnText.Click += new System.EventHandler(this.btnText_Click);
            // 
            // btnOpen
            // 
            this.btnOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnOpen.Image = global::braraVio.AddOns.Dms.DirectScan.GuiLibrary.Properties.Resources.orgScan2009Open;
            this.btnOpen.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnOpen.Name = "btnOpen";
            this.btnOpen.Size = new System.Drawing.Size(23, 20);
            this.btnOpen.Text = "Ö&ffnen";
            this.btnOpen.Visible = false;
            this.btnOpen.Click += new System.EventHandler(this.btnOpen_Click);
            // 
            // btn90Right
            // 
            this.btn90Right.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btn90Right.Image = global::braraVio.AddOns.Dms.DirectScan.GuiLibrary.Properties.Resources.right90;
            this.btn90Right.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btn90Right.Name = "btn90Right";
            this.btn90Right.Size = new System.Drawing.Size(23, 20);
            this.btn90Right.Text = "Ö&ffnen";
            this.btn90Right.Visible = false;
            // 
            // ScanUserControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.toolStripContainer1);
            this.Controls.Add(this.statustext);
            this.Controls.Add(this.listView1);
            this.Controls.Add(this.gdViewer1);
            this.Controls.Add(this.menuStrip1);
            this.Name = "ScanUserControl";
            this.Size = new System.Drawing.Size(633, 503);
            this.Load += new System.EventHandler(this.Form1_Load);
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.toolStripContainer1.TopToolStripPanel.ResumeLayout(false);
            this.toolStripContainer1.TopToolStripPanel.PerformLayout();
            this.toolStripContainer1.ResumeLayout(false);
            this.toolStripContainer1.PerformLayout();
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}

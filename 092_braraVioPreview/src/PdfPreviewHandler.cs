/*
 * Shows a PDF in a preview-host control through a Syncfusion PdfDocumentView that fills the
 * control. Content comes either from a file path or from a COM stream copied into memory.
 * DoPreview only refreshes, and Unload releases the viewer and any memory copy.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices.ComTypes;
using System.Windows.Forms;

namespace braraVio.Preview
{
    public partial class PdfPreviewHandler : PreviewHandler
    {
        public PdfPreviewHandler()
        {

            // The license is registered before InitializeComponent creates the viewer.
            Unlock();
            InitializeComponent();

        }
        private void Unlock()
        {
            Syncfusion.Licensing.SyncfusionLicenseProvider.RegisterLicense("YOUR-SYNCFUSION-LICENSE-KEY");

        }

        /// <summary>
        /// Kept only so Unload can dispose the copy.
        /// </summary>
        private MemoryStream _ms;

        public override void Initialize(string pszFilePath, uint grfMode)
        {
            pdfViewer.Load(pszFilePath);
        }

        public override void DoPreview()
        {
            Refresh();
        }

        public override void Initialize(IStream stream, uint grfMode)
        {
            _ms = new MemoryStream();
            ((ComStream)stream).ManagedStream.CopyTo(_ms);
            // Rewinds after CopyTo, which leaves the position at the end.
            _ms.Position = 0;
            pdfViewer.Load(_ms);
        }

        public override void Unload()
        {
            base.Unload();
            pdfViewer.Unload();
            // Null-conditional because the path overload never creates the stream.
            _ms?.Dispose();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.pdfViewer = new Syncfusion.Windows.Forms.PdfViewer.PdfDocumentView();
            this.SuspendLayout();
            // 
            // pdfViewer
            // 
            this.pdfViewer.BackColor = System.Drawing.Color.White;
            this.pdfViewer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pdfViewer.Location = new System.Drawing.Point(0, 0);
            this.pdfViewer.Name = "pdfViewer";
            this.pdfViewer.Size = new System.Drawing.Size(579, 363);
            this.pdfViewer.TabIndex = 0;
            this.pdfViewer.Text = "pdfViewer";
            // 
            // PdfPreviewHandler
            // 
            this.Controls.Add(this.pdfViewer);
            this.Name = "PdfPreviewHandler";
            this.Size = new System.Drawing.Size(579, 363);
            this.ResumeLayout(false);

        }
    }
}

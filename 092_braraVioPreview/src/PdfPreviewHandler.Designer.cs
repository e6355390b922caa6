namespace braraVio.Preview
{
    partial class PdfPreviewHandler
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private Syncfusion.Windows.Forms.PdfViewer.PdfDocumentView pdfViewer;
    }
}

namespace braraVio.Preview
{
    using System.IO;
    using System.Windows.Forms;

    /// <summary>
    /// Preview handler for standard/framework images (JPG, PNG, BMP, GIF)
    /// </summary>
    public partial class ImagePreviewHandler : PreviewHandler
    {
        private ComStream _stream;

        /// <summary>
        /// Initializes a new instance of the <see cref="ImagePreviewHandler"/> class.
        /// </summary>
        public ImagePreviewHandler()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// Initializes the handler with the file
        /// </summary>
        /// <param name="pstream">The IStream from the file</param>
        /// <param name="grfMode">A grfMode</param>
        public override void Initialize(System.Runtime.InteropServices.ComTypes.IStream pstream, uint grfMode)
        {
            // The cast only succeeds when the host passes a ComStream; any other IStream
            // implementation throws InvalidCastException here.
            this._stream = (ComStream) pstream;
        }

        /// <summary>
        /// Rendering process for the handler
        /// </summary>
        public override void DoPreview()
        {
            var cs = this._stream;
            // Rewind so the bitmap decoder starts at the file header, even if the stream was read
            // before; a non-seekable stream is decoded from its current position.
            if (cs.ManagedStream.CanSeek)
            {
                cs.ManagedStream.Seek(0, SeekOrigin.Begin);
            }

            this.PictureBox.SizeMode = PictureBoxSizeMode.CenterImage;
            // Bitmap keeps reading from this stream, so the stream must stay open while the image
            // is shown; Unload disposes it afterwards.
            this.PictureBox.Image = new System.Drawing.Bitmap(cs.ManagedStream);
        }

        /// <summary>
        /// Unload resources and free memory
        /// </summary>
        public override void Unload()
        {
            // Initialize and DoPreview must have run first, or _stream is still null here.
            this._stream.Dispose();
            base.Unload();
        }

        /// <summary>
        /// Dispose explicit/implicit resources
        /// </summary>
        /// <param name="disposing">True if dispose was called by the user, else false</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }
    }
}

namespace braraVio.Preview
{
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Windows.Forms;

    /// <summary>
    /// Support class for better image rendering
    /// </summary>
    /// <seealso cref="System.Windows.Forms.PictureBox" />
    public partial class ScalingPictureBox : PictureBox
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ScalingPictureBox"/> class.
        /// </summary>
        public ScalingPictureBox()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// Paint override
        /// </summary>
        /// <param name="pe">Paint event arguments</param>
        protected override void OnPaint(PaintEventArgs pe)
        {
            if (this.Image == null)
            {
                return;
            }

            Graphics gr = pe.Graphics;
            gr.InterpolationMode = InterpolationMode.HighQualityBicubic;

            float wf = this.Image.Width;
            float hf = this.Image.Height;

            float controlWidth = this.Width;
            float controlHeight = this.Height;

            // Width is fitted first, then height is checked against the already shrunk size, so
            // aspect ratio is kept. Example: 2000x1000 in a 500x400 pane becomes 500x250, which
            // already fits in height.
            if (wf > controlWidth)
            {
                var factor = wf / controlWidth;
                wf = wf / factor;
                hf = hf / factor;
            }

            // Only shrinking happens; an image smaller than the control keeps its own size.
            if (hf > controlHeight)
            {
                var factor = hf / controlHeight;
                wf = wf / factor;
                hf = hf / factor;
            }

            if (this.SizeMode == PictureBoxSizeMode.CenterImage)
            {
                // Integer halves of the control size minus float halves of the image; a 501-wide
                // control gives 250, not 250.5, so centering may be off by half a pixel.
                var x = (this.Width / 2) - (wf / 2);
                var y = (this.Height / 2) - (hf / 2);
                gr.DrawImage(this.Image, x, y, wf, hf);
                return;
            }

            // Apply normal rendering
            gr.DrawImage(this.Image, 0, 0, wf, hf);
        }

        /// <summary>
        /// Dispose all components
        /// </summary>
        /// <param name="disposing">True if managed resources should be disposed; otherwise, false.</param>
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

namespace braraVio.Preview
{
    using System.Windows.Forms;

    partial class ImagePreviewHandler
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// PictureBox control displaying the image
        /// </summary>
        private ScalingPictureBox PictureBox;

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.PictureBox = new ScalingPictureBox();
            ((System.ComponentModel.ISupportInitialize) (this.PictureBox)).BeginInit();
            this.SuspendLayout();
            // 
            // PictureBox
            // 
            this.PictureBox.Dock = DockStyle.Fill;
            this.PictureBox.Location = new System.Drawing.Point(10, 10);
            this.PictureBox.Margin = new Padding(0);
            this.PictureBox.Name = "PictureBox";
            this.PictureBox.Size = new System.Drawing.Size(444, 528);
            this.PictureBox.TabIndex = 0;
            this.PictureBox.TabStop = false;
            // 
            // ImagePreviewHandler
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.PictureBox);
            this.DoubleBuffered = true;
            this.Margin = new Padding(0);
            this.Name = "ImagePreviewHandler";
            this.Padding = new Padding(10);
            this.Size = new System.Drawing.Size(464, 548);
            ((System.ComponentModel.ISupportInitialize) (this.PictureBox)).EndInit();
            this.ResumeLayout(false);
        }
    }
}

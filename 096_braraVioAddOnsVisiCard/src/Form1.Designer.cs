namespace braraVio.AddOns.VisiCard
{
    partial class Form1
    {
        private System.ComponentModel.IContainer components = null;
        private DirectScanControl directScanControl1;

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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Form1));
            this.directScanControl1 = new DirectScanControl();
            this.SuspendLayout();
            // 
            // directScanControl1
            // 
            this.directScanControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.directScanControl1.Location = new System.Drawing.Point(0, 0);
            this.directScanControl1.Name = "directScanControl1";
            this.directScanControl1.Size = new System.Drawing.Size(653, 727);
            this.directScanControl1.TabIndex = 0;
            this.directScanControl1.Load += new System.EventHandler(this.directScanControl1_Load);
            // 
            // Form1
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(653, 727);
            this.Controls.Add(this.directScanControl1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "Form1";
            this.Text = "braraVio VisiCard";
            this.ResumeLayout(false);
        }
    }
}

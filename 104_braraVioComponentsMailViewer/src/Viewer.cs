/*
 * A WinForms user control filled by a mail browser, which shows a mail by navigating to an HTML
 * data provider built from it.
 */
using Limilabs.Mail;
using Limilabs.Windows;

namespace braraVio.Components.MailViewer
{
    public class Viewer : System.Windows.Forms.UserControl
    {
        System.ComponentModel.IContainer components = null;
        Limilabs.Windows.MailBrowserControl mailBrowserControl1;

        public Viewer()
        {
            InitializeComponent();
        }

        public void SetMail(IMail mail)
        {
            mailBrowserControl1.Navigate(new MailHtmlDataProvider(mail));
        }

        protected override void Dispose(bool disposing)
        {
            // Clean up any resources being used.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Docks the browser to fill the control, so the 703 by 360 designer sizes are only
        /// starting values. Layout is suspended while the child is added.
        /// </summary>
        private void InitializeComponent()
        {
            this.mailBrowserControl1 = new Limilabs.Windows.MailBrowserControl();
            this.SuspendLayout();
            // 
            // mailBrowserControl1
            // 
            this.mailBrowserControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mailBrowserControl1.Location = new System.Drawing.Point(0, 0);
            this.mailBrowserControl1.MinimumSize = new System.Drawing.Size(20, 20);
            this.mailBrowserControl1.Name = "mailBrowserControl1";
            this.mailBrowserControl1.Size = new System.Drawing.Size(703, 360);
            this.mailBrowserControl1.TabIndex = 0;
            // 
            // Viewer
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.mailBrowserControl1);
            this.Name = "Viewer";
            this.Size = new System.Drawing.Size(703, 360);
            this.ResumeLayout(false);
        }
    }
}

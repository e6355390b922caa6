using System.ComponentModel;

// ReSharper disable once CheckNamespace

namespace braraVio.Outlook.Connector
{
    partial class FilingTaskPane
    {

        /// <summary>
        /// Erforderliche Designervariable.
        /// </summary>
        private IContainer components = null;

        public FilingTaskPane()
        {
            InitializeComponent();
        }

        #region Windows Form-Designer-generierter Code

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // ArchivingTaskPane
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.MinimumSize = new System.Drawing.Size(200, 0);
            this.Name = "ArchivingTaskPane";
            this.Size = new System.Drawing.Size(580, 700);
            this.ResumeLayout(false);

        }

        #endregion
    }
}

using System;
using System.ComponentModel;
using System.ComponentModel.Composition;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using log4net;
using braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.System;

namespace braraVio.Outlook.Connector
{
    [Export]
    public class MissingLicenceControl : UserControl
    {
        #region Members

        private WrapLabel LicenceLabel;

        private ILog _log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private IContainer components = null;

        #endregion

        #region Constructor and Dispose

        public MissingLicenceControl()
        {
            _log.Debug("enter ctor MissingLicenceControl()");
            InitializeComponent();
            _log.Debug("initialized MissingLicenceControl()");
            this.Center(LicenceLabel);
            _log.Debug("center set exit");
        }

        private void OnResized(object sender, EventArgs e)
        {
            _log.Debug("enter OnResized");
            this.Center(LicenceLabel);
            _log.Debug("exit OnResized");
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Windows Designer

        private void InitializeComponent()
        {
            LicenceLabel = new WrapLabel();
            this.SuspendLayout();
            // 
            // LicenceLabel
            // 
            this.LicenceLabel.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.LicenceLabel.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            this.LicenceLabel.Location = new System.Drawing.Point(14, 30);
            this.LicenceLabel.Name = "LicenceLabel";
            this.LicenceLabel.Size = new System.Drawing.Size(300, 39);
            this.LicenceLabel.TabIndex = 0;
            this.LicenceLabel.Text = "Die für den Betrieb des braraVio Outlook Connectors erforderliche Lizenz wurde nich" +
    "t gefunden. Bitte kontaktieren Sie den Vertrieb.";
            this.LicenceLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // MissingLicenceControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.Controls.Add(this.LicenceLabel);
            this.Name = "MissingLicenceControl";
            this.Resize += new System.EventHandler(this.OnResized);
            this.ResumeLayout(false);
        }

        #endregion
    }
}

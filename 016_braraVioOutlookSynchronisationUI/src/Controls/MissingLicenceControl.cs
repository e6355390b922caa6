/*
 * WinForms user control that shows a fixed wrapping message in a WrapLabel, which
 * SysControl.Center positions after construction and again on every Resize.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Controls;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.UIInfrastructure.Components.Wrappers;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Controls
{
  internal class MissingLicenceControl : UserControl, IMissingLicenceControl
  {
    private IContainer components;

    private WrapLabel LicenceLabel;

    public MissingLicenceControl()
    {
      this.InitializeComponent();

      // InitializeComponent sets the control's Size before attaching the Resize handler, so the
      // first centring has to happen here.
      SysControl.Center(this, this.LicenceLabel);
    }

    private void OnResized(object sender, EventArgs e)
    {
      SysControl.Center(this, this.LicenceLabel);
    }

    protected override void Dispose(bool disposing)
    {
      if (disposing && this.components != null)
        this.components.Dispose();
      base.Dispose(disposing);
    }

    /// <summary>
    /// Builds the label and control layout inside SuspendLayout and ResumeLayout, then wires
    /// OnResized as the last step before layout resumes.
    /// </summary>
    private void InitializeComponent()
    {
      this.LicenceLabel = new WrapLabel();
      this.SuspendLayout();
      this.LicenceLabel.Font = new System.Drawing.Font("Segoe UI", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte) 0);
      this.LicenceLabel.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
      this.LicenceLabel.Location = new System.Drawing.Point(19, 37);
      this.LicenceLabel.Margin = new Padding(4, 0, 4, 0);
      this.LicenceLabel.Name = "LicenceLabel";
      this.LicenceLabel.Size = new System.Drawing.Size(400, 120);
      this.LicenceLabel.TabIndex = 0;
      this.LicenceLabel.Text = "Die für den Betrieb des braraVio Outlook Connectors erforderliche Lizenz wurde nicht gefunden. Bitte kontaktieren Sie den Vertrieb.";
      this.LicenceLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
      this.AutoScaleDimensions = new System.Drawing.SizeF(8f, 16f);
      this.AutoScaleMode = AutoScaleMode.Font;
      this.BackColor = System.Drawing.SystemColors.ControlLightLight;
      this.Controls.Add((Control) this.LicenceLabel);
      this.Font = new System.Drawing.Font("Microsoft Sans Serif", 4.875f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte) 0);
      this.ForeColor = System.Drawing.SystemColors.ControlText;
      this.Margin = new Padding(4);
      this.Name = nameof (MissingLicenceControl);
      this.Size = new System.Drawing.Size(200, 185);
      this.Resize += new EventHandler(this.OnResized);
      this.ResumeLayout(false);
    }
  }
}

/*
 * Builds the info dialog entirely in code: a label with the product name and the assembly's name
 * and version, plus an OK button that closes the dialog.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

namespace braraVio.AddOns.Dms.DirectScan.GuiLibrary
{
    /// <summary>
    /// Info dialog of the scan control: product name and version of this assembly.
    /// </summary>
    public class AboutBox : Form
    {
        public AboutBox()
        {
            // GetExecutingAssembly is the library that holds AboutBox, so the name and version
            // shown are the library's, not the host program's.
            var assembly = Assembly.GetExecutingAssembly().GetName();
            Text = "Info braraVio DMS DirektScan";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = false;
            MinimizeBox = false;
            ClientSize = new Size(320, 100);
            var info = new Label
            {
                Text = "braraVio DMS DirektScan\r\n" + assembly.Name + "\r\nVersion " + assembly.Version,
                Location = new Point(12, 12),
                AutoSize = true
            };
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(232, 66) };
            // The Click handler closes the form itself, because a button's DialogResult closes the
            // form only when it is shown modally, and miInfo_Click shows it with Show.
            ok.Click += (sender, e) => Close();
            Controls.Add(info);
            Controls.Add(ok);
            AcceptButton = ok;
        }
    }
}

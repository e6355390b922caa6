using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace braraVio.AddOns.Dms.DirectScan.GuiLibrary
{
    /// <summary>
    /// Small progress window shown while a document is saved: its bar runs once through and the
    /// window then closes by itself, since the caller keeps no reference to close it. The caller
    /// waits on a worker thread; the window itself is shown on the thread of the application's
    /// open window, which draws all windows.
    /// </summary>
    public class ProgressWindow : Form
    {
        private ProgressBar progressBar;
        private Label label;
        private Timer timer;

        public void Init()
        {
            Text = "braraVio DMS DirektScan";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            ClientSize = new Size(300, 60);
            ControlBox = false;
            ShowInTaskbar = false;
            label = new Label { Text = "Das Dokument wird gespeichert ...", Location = new Point(10, 8), AutoSize = true };
            progressBar = new ProgressBar { Location = new Point(10, 30), Size = new Size(280, 18), Maximum = 20 };
            Controls.Add(label);
            Controls.Add(progressBar);
            timer = new Timer { Interval = 100 };
            timer.Tick += Timer_Tick;
            Shown += (sender, e) => timer.Start();
        }

        public new DialogResult ShowDialog()
        {
            var owner = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f != this && f.IsHandleCreated);
            if (owner == null || !owner.InvokeRequired) return base.ShowDialog();
            // A save that ends the application closes the owner before the dialog's turn comes: then no dialog.
            try { return (DialogResult)owner.Invoke(new Func<DialogResult>(() => owner.IsDisposed ? DialogResult.None : base.ShowDialog(owner))); }
            catch (InvalidOperationException) { return DialogResult.None; }
        }

        private void Timer_Tick(object sender, EventArgs e)
        {
            if (progressBar.Value < progressBar.Maximum)
            {
                progressBar.Value++;
                return;
            }
            timer.Stop();
            Close();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && timer != null) timer.Dispose();
            base.Dispose(disposing);
        }
    }
}

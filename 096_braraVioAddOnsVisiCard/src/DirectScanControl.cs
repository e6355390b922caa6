/*
 * Shows a scanned card as a zoomed image on top, with its OCR text below in an editable monospace
 * box and a button row at the bottom. ShowWindow and ShowPic both pass their image to ShowImage,
 * which disposes the image shown before, and ShowTxt fills the text. OK raises Ok with the text as
 * the user has corrected it, and Cancel raises Cancel. A click with no subscriber does nothing.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace braraVio.AddOns.VisiCard{
    /// <summary>
    /// Shows the scanned card beside its OCR text for correction; OK hands the corrected text on,
    /// Cancel drops it.
    /// </summary>
    public class DirectScanControl : UserControl{
        public delegate void OkEventHandler(string text);
        public delegate void CancelEventHandler();

        public event OkEventHandler Ok;
        public event CancelEventHandler Cancel;

        private readonly PictureBox pictureBox;
        private readonly TextBox textBox;
        private readonly Button buttonOk;
        private readonly Button buttonCancel;

        public DirectScanControl(){
            pictureBox = new PictureBox { Name = "pictureBox", Dock = DockStyle.Top, Height = 300, SizeMode = PictureBoxSizeMode.Zoom, BorderStyle = BorderStyle.FixedSingle };
            textBox = new TextBox { Name = "textBox", Dock = DockStyle.Fill, Multiline = true, ScrollBars = ScrollBars.Both, WordWrap = false, Font = new Font(FontFamily.GenericMonospace, 9) };
            buttonOk = new Button { Name = "buttonOk", Text = "OK", Width = 90 };
            buttonCancel = new Button { Name = "buttonCancel", Text = "Abbrechen", Width = 90 };
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 36, FlowDirection = FlowDirection.RightToLeft };
            // With RightToLeft flow the first control added sits rightmost, so Abbrechen takes the
            // right edge and OK stands to its left.
            buttons.Controls.Add(buttonCancel);
            buttons.Controls.Add(buttonOk);
            // WinForms docks from the last control added to the first, so the picture takes the
            // top and the buttons the bottom before the text box, added first, fills what is left.
            Controls.Add(textBox);
            Controls.Add(buttons);
            Controls.Add(pictureBox);
            // The text is read when the button is clicked, so the user's corrections are passed
            // on.
            buttonOk.Click += (sender, e) => { if (Ok != null) Ok(textBox.Text); };
            buttonCancel.Click += (sender, e) => { if (Cancel != null) Cancel(); };
        }

        // Shows a card image file.
        public void ShowWindow(string sFileName){
            // The file is read into memory and the image copied into a new Bitmap, so the stream
            // and file can be released while the copy stays valid.
            using (var stream = new System.IO.MemoryStream(System.IO.File.ReadAllBytes(sFileName)))
            using (var image = Image.FromStream(stream)) ShowImage(new Bitmap(image));
        }

        public void ShowPic(int PicID){
            ShowImage(new Bitmap(GdPictureHelper.GetImagingObject().GetBitmapFromGdPictureImage(PicID)));
        }

        public void ShowTxt(string sText){
            // "\r\n" is made "\n" first so that each break is turned into Environment.NewLine
            // exactly once. For example, "A\r\nB\nC" becomes "A\r\nB\r\nC" on Windows. Null shows
            // as empty.
            textBox.Text = (sText ?? "").Replace("\r\n", "\n").Replace("\n", Environment.NewLine);
        }

        private void ShowImage(Image image){
            var old = pictureBox.Image;
            pictureBox.Image = image;
            // The old image is disposed only after it has been replaced, so the box never holds a
            // disposed image.
            if (old != null) old.Dispose();
        }
    }
}

/*
 * Shows a file's contents as read-only text in a docked, multiline text box. The host passes
 * either a path or a COM stream, each Initialize overload fills the box, and DoPreview then
 * repaints.
 */
using System.IO;
using System.Text;

namespace braraVio.Preview;

public class TextPreviewHandler : PreviewHandler
{
    public TextPreviewHandler()
    {
        InitializeComponent();
    }

    public override void Initialize(string pszFilePath, uint grfMode)
    {
        if (!File.Exists(pszFilePath))
        {
            // A missing file leaves the text box empty and raises no error.
            return;
        }

        PreviewTextBox.Text = File.ReadAllText(pszFilePath);
    }

    public override void DoPreview()
    {
        Refresh();
    }

    public override void Initialize(System.Runtime.InteropServices.ComTypes.IStream pstream, uint grfMode)
    {
        // Needs a ComStream to reach its managed stream; other IStream implementations fail the
        // cast.
        var streamWrapper = (ComStream)pstream;

        using (var reader = new BinaryReader(streamWrapper.ManagedStream))
        {
            var arrBytes = reader.ReadBytes((int)streamWrapper.ManagedStream.Length);
            PreviewTextBox.Text = Encoding.Default.GetString(arrBytes);
        }
    }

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
        PreviewTextBox = new System.Windows.Forms.TextBox();
        SuspendLayout();
        //
        // PreviewTextBox
        //
        PreviewTextBox.BackColor = System.Drawing.Color.White;
        PreviewTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
        PreviewTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
        PreviewTextBox.Font = new System.Drawing.Font("Segoe UI", 12F);
        PreviewTextBox.Location = new System.Drawing.Point(10, 10);
        PreviewTextBox.Multiline = true;
        PreviewTextBox.Name = "PreviewTextBox";
        PreviewTextBox.ReadOnly = true;
        PreviewTextBox.Size = new System.Drawing.Size(352, 394);
        PreviewTextBox.TabIndex = 0;
        //
        // TextPreviewHandler
        //
        AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        AutoSize = true;
        BackColor = System.Drawing.Color.White;
        Controls.Add(PreviewTextBox);
        Margin = new System.Windows.Forms.Padding(0);
        Name = "TextPreviewHandler";
        Padding = new System.Windows.Forms.Padding(10);
        Size = new System.Drawing.Size(372, 414);
        ResumeLayout(false);
        PerformLayout();
    }

    private System.ComponentModel.IContainer components = null;
    private System.Windows.Forms.TextBox PreviewTextBox;
}

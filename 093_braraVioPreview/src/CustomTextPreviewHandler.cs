/*
 * Shows a stream from the preview host as text in a read-only, multiline text box that fills the
 * control.
 */
namespace braraVio.Preview
{
	using System.IO;
	using System.Runtime.InteropServices.ComTypes;
	using System.Text;
	using System.Windows.Forms;

	/// <summary>
	/// Shows a text that the host hands in as a UTF-8 stream, read-only.
	/// </summary>
	public class CustomTextPreviewHandler : PreviewHandler
	{
		private readonly TextBox CustomTextBox;

		public CustomTextPreviewHandler()
		{
			this.CustomTextBox = new TextBox { BackColor = System.Drawing.Color.White, BorderStyle = BorderStyle.None, Dock = DockStyle.Fill, Multiline = true, ReadOnly = true, Name = "CustomTextBox" };
			this.Controls.Add(this.CustomTextBox);
			this.BackColor = System.Drawing.Color.White;
			this.Name = "CustomTextPreviewHandler";
		}

		public override void Initialize(IStream pstream, uint grfMode)
		{
			// The cast requires the host's IStream to be a ComStream, whose managed stream is read
			// directly.
			var stream = ((ComStream)pstream).ManagedStream;
			// A byte order mark overrides UTF-8, and leaveOpen keeps the host's stream open after
			// the reader is disposed.
			using (var reader = new StreamReader(stream, Encoding.UTF8, true, 1024, true))
			{
				this.CustomTextBox.Text = reader.ReadToEnd();
			}
		}
	}
}

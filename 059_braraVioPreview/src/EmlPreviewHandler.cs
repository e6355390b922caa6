using System.Runtime.InteropServices.ComTypes;
using System.Text;
using System.Windows.Forms;

namespace braraVio.Preview
{
	/// <summary>
	/// Shows an e-mail file (.eml): sender, subject, date and the plain-text body, read-only. The
	/// message is read by the MsgReader package.
	/// </summary>
	public class EmlPreviewHandler : PreviewHandler
	{
		private readonly TextBox MailTextBox = new TextBox { BackColor = System.Drawing.Color.White, BorderStyle = BorderStyle.None, Dock = DockStyle.Fill, Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Vertical };

		public EmlPreviewHandler()
		{
			Controls.Add(MailTextBox);
		}

		public override void Initialize(IStream pstream, uint grfMode)
		{
			var message = MsgReader.Mime.Message.Load(((ComStream)pstream).ManagedStream);
			var text = new StringBuilder();
			text.AppendLine(message.Headers.From?.ToString());
			text.AppendLine(message.Headers.Subject);
			text.AppendLine(message.Headers.DateSent.ToString("g"));
			text.AppendLine();
			text.Append(message.TextBody?.GetBodyAsText());
			MailTextBox.Text = text.ToString();
		}
	}
}

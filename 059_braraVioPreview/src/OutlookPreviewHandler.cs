using System.Runtime.InteropServices.ComTypes;
using System.Text;
using System.Windows.Forms;

namespace braraVio.Preview
{
	/// <summary>
	/// Shows an Outlook message file (.msg): sender, subject, date and the plain-text body,
	/// read-only. The message is read by the MsgReader package.
	/// </summary>
	public class OutlookPreviewHandler : PreviewHandler
	{
		private readonly TextBox MailTextBox = new TextBox { BackColor = System.Drawing.Color.White, BorderStyle = BorderStyle.None, Dock = DockStyle.Fill, Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Vertical };

		public OutlookPreviewHandler()
		{
			Controls.Add(MailTextBox);
		}

		public override void Initialize(IStream pstream, uint grfMode)
		{
			using (var message = new MsgReader.Outlook.Storage.Message(((ComStream)pstream).ManagedStream))
			{
				var text = new StringBuilder();
				text.AppendLine(message.Sender?.DisplayName + " <" + message.Sender?.Email + ">");
				text.AppendLine(message.Subject);
				text.AppendLine(message.SentOn?.ToString("g"));
				text.AppendLine();
				text.Append(message.BodyText);
				MailTextBox.Text = text.ToString();
			}
		}
	}
}

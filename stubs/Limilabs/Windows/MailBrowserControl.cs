// Stand-in for Limilabs.Windows.MailBrowserControl and MailHtmlDataProvider (commercial library, not
// served): the library's control renders a message in Internet Explorer, which is not to be had
// here; this plain control shows the message's subject and text in a read-only text box.
using System.Windows.Forms;
using Limilabs.Mail;

namespace Limilabs.Windows
{
    public class MailHtmlDataProvider
    {
        public MailHtmlDataProvider(IMail mail) { Mail = mail; }
        public IMail Mail { get; }
    }

    public class MailBrowserControl : UserControl
    {
        private readonly TextBox _text = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill };

        public MailBrowserControl() { Controls.Add(_text); }

        public void Navigate(MailHtmlDataProvider provider) =>
            _text.Text = provider.Mail.Subject + "\r\n\r\n" + provider.Mail.Text;
    }
}

// Stand-in for Limilabs.Mail.MailBuilder, IMail, Log, Limilabs.Mail.Headers.MailBox and
// Limilabs.Mail.MIME.MimeData (commercial library, not served): a builder that collects addresses,
// subject, text, HTML, embedded images and attachments and creates a MIME message with MimeKit.
using System.Collections.Generic;
using System.IO;
using System.Linq;
using MimeKit;
using System.Text;
using MimeKit.Text;

namespace Limilabs.Mail
{
    /// <summary>A created message: its headers and bodies, saved as .eml.</summary>
    public interface IMail
    {
        Headers.MailBox Sender { get; }
        string Subject { get; }
        string Text { get; }
        void Save(string fileName);
    }

    /// <summary>Limilabs' protocol log switch: when on, the SMTP dialogue is written to the trace listeners.</summary>
    public static class Log
    {
        public static bool Enabled { get; set; }
    }

    public class MailBuilder
    {
        private readonly List<MIME.MimeData> _visuals = new List<MIME.MimeData>();
        private readonly List<MIME.MimeData> _attachments = new List<MIME.MimeData>();

        public IList<Headers.MailBox> From { get; } = new List<Headers.MailBox>();
        public IList<Headers.MailBox> To { get; } = new List<Headers.MailBox>();
        public IList<Headers.MailBox> Cc { get; } = new List<Headers.MailBox>();
        public IList<Headers.MailBox> Bcc { get; } = new List<Headers.MailBox>();
        public string Subject { get; set; }
        public string Text { get; set; }
        public string Html { get; private set; }

        /// <summary>Derive the text part from the HTML when no text is set.</summary>
        public bool CreatePlainTextAutomatically { get; set; }

        public void LoadHtml(string html) => Html = html;

        /// <summary>An image shown inside the HTML; its content id is the file name until the caller sets another.</summary>
        public MIME.MimeData AddVisual(string path)
        {
            var visual = new MIME.MimeData(path) { ContentId = Path.GetFileName(path) };
            _visuals.Add(visual);
            return visual;
        }

        public MIME.MimeData AddAttachment(string path)
        {
            var attachment = new MIME.MimeData(path);
            _attachments.Add(attachment);
            return attachment;
        }

        public IMail Create()
        {
            var message = new MimeMessage { Subject = Subject ?? string.Empty };
            message.From.AddRange(From.Select(m => m.ToMailbox()));
            message.To.AddRange(To.Select(m => m.ToMailbox()));
            message.Cc.AddRange(Cc.Select(m => m.ToMailbox()));
            message.Bcc.AddRange(Bcc.Select(m => m.ToMailbox()));

            var body = new BodyBuilder { HtmlBody = Html, TextBody = Text };
            if (Html != null && string.IsNullOrEmpty(Text) && CreatePlainTextAutomatically)
                body.TextBody = PlainText(Html);
            foreach (var visual in _visuals)
                body.LinkedResources.Add(visual.Path).ContentId = visual.ContentId;
            foreach (var attachment in _attachments)
                body.Attachments.Add(attachment.Path);
            message.Body = body.ToMessageBody();
            return new MimeMail(message);
        }

        // The text of the HTML: its data, with a line break for each break, paragraph, row and heading.
        private static string PlainText(string html)
        {
            var text = new StringBuilder();
            bool skip = false;
            var tokenizer = new HtmlTokenizer(new StringReader(html));
            while (tokenizer.ReadNextToken(out var token))
            {
                if (token is HtmlTagToken tag)
                {
                    if (tag.Id == HtmlTagId.Style || tag.Id == HtmlTagId.Script || tag.Id == HtmlTagId.Head) skip = !tag.IsEndTag;
                    else if (tag.Id == HtmlTagId.Br || (tag.IsEndTag && (tag.Id == HtmlTagId.P || tag.Id == HtmlTagId.Div || tag.Id == HtmlTagId.TR
                        || tag.Id == HtmlTagId.H1 || tag.Id == HtmlTagId.H2 || tag.Id == HtmlTagId.H3))) text.AppendLine();
                }
                else if (token is HtmlDataToken data && !skip)
                    text.Append(data.Data);
            }
            return text.ToString().Trim();
        }
    }

    /// <summary>A message made by the builder.</summary>
    internal sealed class MimeMail : IMail
    {
        public MimeMail(MimeMessage message) { Message = message; }
        public MimeMessage Message { get; }
        public Headers.MailBox Sender => Message.From.Mailboxes.Select(m => new Headers.MailBox(m.Address, m.Name)).FirstOrDefault();
        public string Subject => Message.Subject;
        public string Text => Message.TextBody;
        public void Save(string fileName) => Message.WriteTo(fileName);
    }
}

namespace Limilabs.Mail.Headers
{
    public class MailBox
    {
        public MailBox(string address, string name = null) { Address = address; Name = name; }
        public string Address { get; }
        public string Name { get; }
        internal MailboxAddress ToMailbox() => new MailboxAddress(Name ?? string.Empty, Address);
    }
}

namespace Limilabs.Mail.MIME
{
    /// <summary>A file part of the message (embedded image or attachment).</summary>
    public class MimeData
    {
        internal MimeData(string path) { Path = path; }
        internal string Path { get; }
        public string ContentId { get; set; }
    }
}

// Stand-in for Outlook's recipients, address entries, Exchange users and attachments. A recipient
// resolves by address: an SMTP address resolves to itself, a name to the e-mail address of the
// contact of that name in the session's folders. A recipient of an address line (To, CC, BCC, as a
// mail read from a file has them) that is an SMTP address has that address, as a received mail's do.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Microsoft.Office.Interop.Outlook
{
    public class Recipients : IEnumerable
    {
        private readonly OutlookItem _item;
        private readonly List<Recipient> _recipients = new List<Recipient>();
        internal Recipients(OutlookItem item) { _item = item; }

        public int Count => _recipients.Count;
        public Recipient this[object Index] => Index is int i ? _recipients[i - 1] : _recipients.FirstOrDefault(r => string.Equals(r.Name, Convert.ToString(Index), StringComparison.OrdinalIgnoreCase));
        public IEnumerator GetEnumerator() => _recipients.ToList().GetEnumerator();

        public Recipient Add(string Name)
        {
            var recipient = new Recipient(_item.Session ?? new ApplicationClass().Session, Name);
            _recipients.Add(recipient);
            return recipient;
        }

        internal string Line(OlMailRecipientType type) => string.Join("; ", _recipients.Where(r => r.Type == (int)type).Select(r => r.Name));

        internal void SetLine(OlMailRecipientType type, string line)
        {
            _recipients.RemoveAll(r => r.Type == (int)type);
            foreach (var name in (line ?? "").Split(';').Select(n => n.Trim()).Where(n => n.Length > 0))
            {
                var recipient = Add(name);
                recipient.Type = (int)type;
                if (Recipient.IsSmtpAddress(name)) recipient.Address = name;
            }
        }
    }

    public class Recipient
    {
        private readonly NameSpace _session;
        internal Recipient(NameSpace session, string name) { _session = session; Name = name; Type = (int)OlMailRecipientType.olTo; }

        public string Name { get; private set; }
        public string Address { get; internal set; }
        public int Type { get; set; }
        public bool Resolved { get; private set; }
        public AddressEntry AddressEntry => Resolved ? new AddressEntry(Name, Address) : null;

        public bool Resolve()
        {
            if (Resolved) return true;
            var name = Name.Trim();
            if (IsSmtpAddress(name)) Address = name;
            else
            {
                var contact = _session?.Contacts.FirstOrDefault(c => !string.IsNullOrEmpty(c.Email1Address)
                    && (string.Equals(c.FullName, name, StringComparison.OrdinalIgnoreCase) || string.Equals(c.LastName, name, StringComparison.OrdinalIgnoreCase)));
                if (contact == null) return false;
                Address = contact.Email1Address;
            }
            Resolved = true;
            return true;
        }

        internal static bool IsSmtpAddress(string text) => text.IndexOf('@') > 0 && text.IndexOf(' ') < 0;
    }

    public class AddressEntry
    {
        internal AddressEntry(string name, string address) { Name = string.IsNullOrEmpty(name) ? address : name; Address = address; }
        public string Name { get; }
        public string Address { get; }
        public string Type => "SMTP";
        public OlAddressEntryUserType AddressEntryUserType => OlAddressEntryUserType.olSmtpAddressEntry;
        /// <summary>No Exchange server stands behind this session: there is no Exchange user or list.</summary>
        public ExchangeUser GetExchangeUser() => null;
        public ExchangeDistributionList GetExchangeDistributionList() => null;
        public PropertyAccessor PropertyAccessor { get; } = new PropertyAccessor();
        /// <summary>The members of a distribution list; an address entry of one person has none.</summary>
        public AddressEntries Members => null;
    }

    public class AddressEntries : List<AddressEntry> { }

    public class ExchangeUser
    {
        public string PrimarySmtpAddress { get; internal set; }
    }

    public class ExchangeDistributionList
    {
        public string PrimarySmtpAddress { get; internal set; }
    }

    public class Attachments : IEnumerable
    {
        private readonly OutlookItem _owner;
        private readonly List<Attachment> _attachments = new List<Attachment>();
        internal Attachments(OutlookItem owner) { _owner = owner; }
        public int Count => _attachments.Count;
        public Attachment this[object Index] => _attachments[Convert.ToInt32(Index) - 1];
        public IEnumerator GetEnumerator() => _attachments.ToList().GetEnumerator();

        /// <summary>Attaches a file by its path (its content is read now).</summary>
        public Attachment Add(object Source, object Type = null, object Position = null, object DisplayName = null)
        {
            var path = Convert.ToString(Source);
            var attachment = new Attachment(Path.GetFileName(path), File.ReadAllBytes(path), Type is OlAttachmentType t ? t : OlAttachmentType.olByValue)
            {
                Parent = _owner,
                DisplayName = DisplayName as string ?? Path.GetFileName(path)
            };
            _attachments.Add(attachment);
            return attachment;
        }
    }

    public class Attachment
    {
        internal Attachment(string fileName, byte[] content, OlAttachmentType type) { FileName = fileName; Content = content; Type = type; }
        internal byte[] Content { get; }
        /// <summary>The item that holds the attachment.</summary>
        public dynamic Parent { get; internal set; }
        public string FileName { get; }
        public string DisplayName { get; set; }
        public OlAttachmentType Type { get; }
        public PropertyAccessor PropertyAccessor { get; } = new PropertyAccessor();
        public void SaveAsFile(string Path) => File.WriteAllBytes(Path, Content);
    }
}

// Stand-in for Outlook's store on disk: a host (or a test) fills a folder from a small XML file,
// one element per item (<contact>, <appointment>, <mail>, <report>, <task>) whose attributes are the item's
// properties (names Outlook does not know become user properties, e.g. orgID and orgTable), with
// <attachment name="a.pdf">base64</attachment> children for mails. Items written with SaveAs are a
// plain header block and the body; a .vcf is read as a vCard (OpenSharedItem).
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Linq;

namespace Microsoft.Office.Interop.Outlook
{
    public static class StoreFile
    {
        /// <summary>Replaces the items of the folder by those of the file; returns how many it read.</summary>
        public static int Load(MAPIFolder folder, string path)
        {
            var target = (Folder)folder;
            target.Items.Change(items => items.Clear());
            foreach (var element in XDocument.Load(path).Root.Elements())
            {
                var type = element.Name.LocalName == "contact" ? OlItemType.olContactItem
                         : element.Name.LocalName == "appointment" ? OlItemType.olAppointmentItem
                         : element.Name.LocalName == "task" ? OlItemType.olTaskItem : OlItemType.olMailItem;
                // In Outlook a report item comes only from the transport and CreateItem cannot
                // make one; this stub builds it directly in the folder.
                var item = element.Name.LocalName == "report" ? new ReportItem(target) : OutlookItem.Create(type, target);
                DateTime? modified = null;
                foreach (var attribute in element.Attributes())
                {
                    var name = attribute.Name.LocalName;
                    if (name == nameof(OutlookItem.LastModificationTime)) modified = DateTime.Parse(attribute.Value, CultureInfo.InvariantCulture);
                    else if (item.PlainPropertyNames.Contains(name)) item.SetValueByName(name, Parse(item.GetType().GetProperty(name).PropertyType, attribute.Value));
                    else item.UserProperties.Add(name, OlUserPropertyType.olText).Value = attribute.Value;
                }
                foreach (var attachment in element.Elements("attachment"))
                {
                    var file = System.IO.Path.Combine(System.IO.Path.GetTempPath(), (string)attachment.Attribute("name"));
                    File.WriteAllBytes(file, Convert.FromBase64String(attachment.Value.Trim()));
                    item.Attachments.Add(file);
                    File.Delete(file);
                }
                item.Save();
                // Outlook's LastModificationTime is read-only and set by saving; this stub lets it
                // be set, and sets it only after Save, so the file's time is the one the item
                // keeps.
                if (modified.HasValue) item.LastModificationTime = modified.Value;
            }
            return target.Items.Count;
        }

        private static object Parse(Type type, string text)
            => type == typeof(DateTime) ? DateTime.Parse(text, CultureInfo.InvariantCulture)
             : type == typeof(bool) ? bool.Parse(text)
             : type.IsEnum ? Enum.Parse(type, text)
             : type == typeof(int) ? int.Parse(text, CultureInfo.InvariantCulture) : (object)text;

        internal static void WriteItem(OutlookItem item, string path)
        {
            var text = new StringBuilder();
            if (item is ContactItem contact && path.EndsWith(".vcf", StringComparison.OrdinalIgnoreCase))
            {
                text.AppendLine("BEGIN:VCARD").AppendLine("VERSION:3.0")
                    .AppendLine($"N:{contact.LastName};{contact.FirstName}").AppendLine($"FN:{contact.FullName}")
                    .AppendLine($"ORG:{contact.CompanyName}").AppendLine($"EMAIL:{contact.Email1Address}")
                    .AppendLine($"TEL;TYPE=WORK:{contact.BusinessTelephoneNumber}").AppendLine("END:VCARD");
            }
            else
            {
                text.AppendLine("X-Message-Class: " + item.MessageClass);
                foreach (var name in item.PlainPropertyNames.Where(n => n != nameof(OutlookItem.Body) && n != nameof(MailItem.HTMLBody)))
                {
                    var value = item.GetValueByName(name);
                    if (value is string s && s.Length == 0 || value is DateTime d && d == OutlookItem.NoDate) continue;
                    text.AppendLine(name + ": " + Convert.ToString(value, CultureInfo.InvariantCulture));
                }
                foreach (Attachment attachment in item.Attachments) text.AppendLine("X-Attachment: " + attachment.FileName);
                text.AppendLine().Append(item is MailItem mail && mail.BodyFormat == OlBodyFormat.olFormatHTML ? mail.HTMLBody : item.Body);
            }
            File.WriteAllText(path, text.ToString(), Encoding.UTF8);
        }

        internal static object ReadItem(NameSpace session, string path)
        {
            var lines = File.ReadAllLines(path);
            if (lines.FirstOrDefault() == "BEGIN:VCARD")
            {
                var contact = new ContactItem(null);
                foreach (var line in lines)
                {
                    var colon = line.IndexOf(':');
                    if (colon < 0) continue;
                    var key = line.Substring(0, colon).Split(';')[0].ToUpperInvariant();
                    var value = line.Substring(colon + 1);
                    if (key == "N") { var parts = value.Split(';'); contact.LastName = parts[0]; contact.FirstName = parts.Length > 1 ? parts[1] : ""; }
                    else if (key == "ORG") contact.CompanyName = value.Split(';')[0];
                    else if (key == "EMAIL") contact.Email1Address = value;
                    else if (key == "TEL") contact.BusinessTelephoneNumber = value;
                    else if (key == "TITLE") contact.JobTitle = value;
                }
                return contact;
            }
            var messageClass = lines.FirstOrDefault(l => l.StartsWith("X-Message-Class: "))?.Substring(17) ?? "IPM.Note";
            var item = OutlookItem.Create(OlItemTypes.ItemTypeOf(messageClass), null);
            var blank = Array.IndexOf(lines, "");
            foreach (var line in lines.Take(blank < 0 ? lines.Length : blank).Skip(1).Where(l => !l.StartsWith("X-")))
            {
                var colon = line.IndexOf(": ", StringComparison.Ordinal);
                var name = line.Substring(0, colon);
                if (item.PlainPropertyNames.Contains(name) && item.GetType().GetProperty(name).CanWrite)
                    item.SetValueByName(name, Parse(item.GetType().GetProperty(name).PropertyType, line.Substring(colon + 2)));
            }
            if (blank >= 0) item.Body = string.Join(Environment.NewLine, lines.Skip(blank + 1));
            return item;
        }
    }
}

/*
 * Runs the mail connector against a real Outlook session and a database file. Each test first
 * copies Data/mail.xml to a unique temp .odb, opens it as ADMIN and hands it to Init; Dispose
 * deletes the copy. The tests then call a CreateFromTemplatePath method with template path, table,
 * document field and record oid. They check the result through Outlook's object model (the active
 * inspector or the Sent Mail folder) and by reopening the database file.
 */
using System;
using System.IO;
using System.Linq;
using braraVio.Interop.DbServer;
using Microsoft.Office.Interop.Outlook;
using Xunit;
using Connector = braraVio.Outlook.Automation.Application;

namespace braraVio.Outlook.Tests
{
    /// <summary>
    /// The mail connector as the CRM calls it (ProgId braraVio.Outlook.Connector): Init with the
    /// open database, then a mail from a template for the record the client stands on.
    /// </summary>
    public sealed class ConnectorTests : IDisposable
    {
        /// <summary>
        /// A new Guid name per instance means every test gets its own copy, because xUnit builds a
        /// fresh instance for each test.
        /// </summary>
        private readonly string _file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".odb");
        private readonly string _template = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "angebot.osm");
        private readonly Database _db;
        private readonly Connector _connector = new Connector();

        public ConnectorTests()
        {
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "mail.xml"), _file);
            _db = new ServerClass().Open(_file, "ADMIN", "secret");
            // Init runs before any test body, so every template call below finds the database
            // already set.
            _connector.Init(_db);
        }

        [Fact]
        public void A_mail_is_built_from_the_template_for_the_record()
        {
            _connector.CreateFromTemplatePath(_template, "Adressen", "Dokument", "a1");

            // The built mail is read from whatever inspector is active after the call; the cast
            // throws if its current item is not a mail.
            var mail = (MailItem)new Application().ActiveInspector().CurrentItem;
            Assert.Equal("Angebot für Bernd Berg", mail.Subject);
            Assert.Equal("bernd@berg.example", mail.To);
            Assert.Equal("vertrieb@braravio.example", mail.CC);
            Assert.StartsWith("Guten Tag Berg, anbei unser Angebot.", mail.Body);
        }

        [Fact]
        public void A_sent_mail_is_stored_in_the_record()
        {
            _connector.CreateFromTemplatePathAndSend(_template, "Adressen", "Dokument", "a1");

            // Cast<MailItem> throws if the Sent Mail folder holds any item that is not a mail.
            var sent = new Application().Session.GetDefaultFolder(OlDefaultFolders.olFolderSentMail).Items.Cast<MailItem>();
            Assert.Contains(sent, m => m.Subject == "Angebot für Bernd Berg");
            // A second, independent Open of the same file shows what the send actually stored, not
            // the connector's in-memory state.
            var reopened = new ServerClass().Open(_file, "ADMIN", "secret").Tables["Adressen"];
            Assert.True(reopened.FindOid("a1"));
            // The stored document is decoded as UTF-8 and searched for the subject header line.
            var stored = System.Text.Encoding.UTF8.GetString((byte[])reopened.Fields["Dokument"].Document.ReadData(0, 100000));
            Assert.Contains("Subject: Angebot für Bernd Berg", stored);
            Assert.StartsWith("Guten Tag Berg", (string)reopened.Fields["Memo"].Value);
        }

        [Fact]
        public void A_missing_template_is_refused()
        {
            var missing = Path.Combine(Path.GetTempPath(), "fehlt.osm");

            // The refusal must name the path it could not find.
            var error = Assert.Throws<ApplicationException>(() => _connector.CreateFromTemplatePath(missing, "Adressen", "Dokument", "a1"));
            Assert.Contains(missing, error.Message);
        }

        public void Dispose() => File.Delete(_file);
    }
}

using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using braraVio.Interop.DbServer;
using BodyType = braraVio.Outlook.Synchronisation.API.Enums.Outlook.BodyType;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Builders;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Transformers.Arrays;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using braraVio.Outlook.Synchronisation.Managers.Installers;
using braraVio.Outlook.Synchronisation.Models.DTO.Outlook;
using braraVio.Outlook.Synchronisation.Models.Installers;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Office.Interop.Outlook;
using Xunit;

namespace braraVio.Outlook.Synchronisation.Managers.Tests
{
    public sealed class ManagersTests : IDisposable
    {
        private readonly string _file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".odb");
        private readonly Database _db;
        private readonly ServiceProvider _provider;

        public ManagersTests()
        {
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "crm.xml"), _file);
            _db = new ServerClass().Open(_file, "ADMIN", "secret");
            // The managers' and models' installers, as the add-in (046) and the mail server (110) use them.
            _provider = new ServiceCollection().BuildersInstall().TransformersInstall().BraraViosInstall().BuildServiceProvider();
        }

        /// <summary>
        /// A mail from a CRM template for the record the client stands on: %%expressions%% in the
        /// subject, recipients and body are evaluated on it; plain lines stay as written.
        /// </summary>
        [Fact]
        public void The_mail_builder_fills_subject_and_recipients_from_the_record()
        {
            var addresses = _db.Tables["Adressen"];
            Assert.True(addresses.FindOid("a2"));
            var template = new Template
            {
                Subject = new List<string> { "Angebot für ", "%%Adressen->Vorname & \" \" & Adressen->Name%%" },
                Recipients = new List<string> { "%%Adressen->EMail%%" },
                CCs = new List<string> { "vertrieb@braravio.example" },
                Body = new List<string> { "Guten Tag %%Adressen->Name%%," },
                Type = BodyType.Text,
            };
            var mail = (MailItem)new Application().CreateItem(OlItemType.olMailItem);

            var builder = _provider.GetRequiredService<IMailBuilder>();
            builder.Init(_db);
            builder.BuildMail(template, mail, false);

            Assert.Equal("Angebot für Bernd Berg", mail.Subject);
            var recipient = mail.Recipients.Cast<Recipient>().Single(r => r.Type == (int)OlMailRecipientType.olTo);
            Assert.Equal("bernd@berg.example", recipient.Address);
            Assert.Equal("vertrieb@braravio.example", mail.CC);
            Assert.StartsWith("Guten Tag Berg,", mail.Body);
        }

        /// <summary>
        /// A text template without a signature of its own takes the account's signature that
        /// Outlook put into the new mail: once, after the template text.
        /// </summary>
        [Fact]
        public void A_text_template_without_signature_takes_the_account_signature_once()
        {
            Assert.True(_db.Tables["Adressen"].FindOid("a2"));
            var template = new Template { Body = new List<string> { "Guten Tag %%Adressen->Name%%," }, Type = BodyType.Text };
            var mail = (MailItem)new Application().CreateItem(OlItemType.olMailItem);
            mail.BodyFormat = OlBodyFormat.olFormatPlain;
            mail.Body = "Viele Grüße, Anna";

            var builder = _provider.GetRequiredService<IMailBuilder>();
            builder.Init(_db);
            builder.BuildMail(template, mail, false);

            Assert.StartsWith("Guten Tag Berg,", mail.Body);
            Assert.EndsWith("Viele Grüße, Anna", mail.Body);
        }

        /// <summary>
        /// A %%document field%% entry that yields no document is skipped; the template's other
        /// attachments still go into the mail.
        /// </summary>
        [Fact]
        public void A_document_field_entry_without_a_document_is_skipped()
        {
            Assert.True(_db.Tables["Adressen"].FindOid("a2"));
            var file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".txt");
            File.WriteAllText(file, "Preisliste");
            var template = new Template { Attachments = new List<string> { "%%Adressen->Gibtsnicht%%", file }, Type = BodyType.Text, TemplatePath = Path.GetTempPath() };
            var mail = (MailItem)new Application().CreateItem(OlItemType.olMailItem);

            var builder = _provider.GetRequiredService<IMailBuilder>();
            builder.Init(_db);
            try
            {
                builder.BuildMail(template, mail, false);
            }
            finally
            {
                File.Delete(file);
            }

            Assert.Equal(Path.GetFileName(file), mail.Attachments.Cast<Attachment>().Single().FileName);
        }

        /// <summary>
        /// The CRM's GetValues rows become one object row per record: the fields, then the record's
        /// OID (row -2 of the array) and the table's name.
        /// </summary>
        [Fact]
        public void A_record_row_ends_with_its_oid_and_its_table()
        {
            var addresses = _db.Tables["Adressen"];
            Array fields = new object[] { addresses.Fields["Name"], addresses.Fields["ModifiziertAm"], addresses.Fields["Betreff"] };
            var values = (object[,])addresses.GetValues(ref fields, -1, OrgDbGetValuesEnum.ORGDB_GETVALUES_NORMAL, "Adressen->ID=\"2\"");

            var read = _provider.GetRequiredService<IOrgRead>();
            read.Table = addresses;
            var transform = _provider.GetRequiredService<IOrgTransformArray<IEnumerable<object[]>>>();
            transform.OrgRead = read;
            var row = transform.Process(values, CancellationToken.None).Single();

            Assert.Equal(new object[] { "Berg", new DateTime(2024, 5, 1, 10, 0, 0), "", "a2", "Adressen" }, row);
        }

        public void Dispose()
        {
            _provider.Dispose();
            File.Delete(_file);
        }
    }
}

using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Filing;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Models.DTO.Results;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using Microsoft.Office.Interop.Outlook;
using Xunit;

namespace braraVio.Outlook.Synchronisation.Services.Tests
{
    [Collection(nameof(Engine))]
    public class FilingTests
    {
        private static string DataFile(string name) => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", name);

        /// <summary>
        /// Filing a received mail into an address, as the filing service does it: the mail answers
        /// the queries of the table's import configuration, the answers are written into the record,
        /// and the mail itself (with its attachment) is stored as a document. (The service's own
        /// filing method cannot run here: it also holds the WPF dispatcher calls of deleting after
        /// filing, whose types Mono's WindowsBase lacks.)
        /// </summary>
        [Fact]
        public async Task A_mail_filed_into_a_record_is_stored_as_a_document()
        {
            using var engine = new Engine("crm.xml");
            engine.TakeSnapshot();
            var inbox = (Folder)engine.Outlook.Session.GetDefaultFolder(OlDefaultFolders.olFolderInbox);
            StoreFile.Load(inbox, DataFile("inbox.xml"));
            // The user's option "store the message as a document" (the ribbon's toggle).
            engine.Factory.Create<IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs>>().StoreMessageAsDocument = true;
            var message = engine.Factory.Create<IOutlookMessage>().CreateItem(inbox.Items.Cast<MailItem>().Single());
            var table = engine.Factory.Create<IStructuredTableProvider<SearchConfiguration, ImportConfiguration>>().GetTable("Adressen");
            var importType = table.ImportConfig.ImportTypes.Single(t => t.DataType == message.DataType);

            await message.BeginQuery(importType);
            var values = new Dictionary<string, object>();
            foreach (var mapping in importType.FieldMappings)
            {
                var answer = mapping.QueryType == QueryType.Constant ? mapping.Query : await message.Query(mapping.Query);
                values.Add(mapping.Target, answer is Task<object> pending ? await pending : answer);
            }
            message.EndQuery();
            var record = engine.Sessions.BackgroundSession.Tables["Adressen"];
            Assert.True(record.FindOid("a2"));
            var warnings = record.WriteValues(values, engine.Factory);
            record.Write();

            Assert.Empty(warnings);
            var db = new ServerClass().Open(engine.DatabaseFile, "ADMIN", "secret");
            var addresses = db.Tables["Adressen"];
            Assert.True(addresses.FindOid("a2"));
            Assert.Equal("Ihr Angebot", addresses.Fields["Betreff"].Value);
            Assert.Equal("E-Mail", addresses.Fields["Art"].Value);
            var stored = System.Text.Encoding.UTF8.GetString((byte[])addresses.Fields["Dokument"].Document.ReadData(0, 100000));
            Assert.Contains("Subject: Ihr Angebot", stored);
            Assert.Contains("X-Attachment: angebot.txt", stored);
        }

        /// <summary>
        /// Filing a contact: a mapped user property that is not one of the contact's named
        /// properties (a text field) is answered with its text.
        /// </summary>
        [Fact]
        public async Task A_contacts_text_user_property_is_answered_with_its_text()
        {
            using var engine = new Engine("crm.xml");
            var item = (ContactItem)engine.Outlook.CreateItem(OlItemType.olContactItem);
            item.UserProperties.Add("Abteilung", OlUserPropertyType.olText).Value = "Vertrieb";
            var contact = engine.Factory.Create<IOutlookContact>().CreateItem(item);

            await contact.BeginQuery(new ImportType { DataType = contact.DataType, FieldMappings = new List<FieldMapping> { new FieldMapping { Target = "Abteilung", Query = "Abteilung" } } });

            Assert.Equal("Vertrieb", await contact.Query("Abteilung"));
        }

        /// <summary>
        /// Each sync and filing call first sets the background session on the user's tenant
        /// (MatchActiveTenant); on a database without tenants (crm.xml) both stand on its one tenant.
        /// </summary>
        [Fact]
        public void A_sync_call_on_a_database_without_tenants_matches_the_sessions_tenant()
        {
            using var engine = new Engine("crm.xml");
            var context = engine.Factory.Create<IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs>>();

            context.MatchActiveTenant(true);

            Assert.Equal("", context.ActiveTenant);
            Assert.False(context.ShowActiveTenant);
        }
    }
}

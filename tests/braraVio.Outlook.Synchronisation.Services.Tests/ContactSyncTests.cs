using System;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Enums.Syncing;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.Outlook;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using Microsoft.Office.Interop.Outlook;
using Xunit;

namespace braraVio.Outlook.Synchronisation.Services.Tests
{
    [Collection(nameof(Engine))]
    public class ContactSyncTests
    {
        private static string DataFile(string name) => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", name);

        /// <summary>
        /// The add-in's SynchronizeContacts: the user's "OutlookFavorit" addresses against the contacts
        /// folder, each side by ID and modification time, the database winning a tie.
        /// </summary>
        [Fact]
        public async Task Contacts_sync_both_ways_and_the_database_wins_a_tie()
        {
            using var engine = new Engine("crm.xml");
            engine.TakeSnapshot();

            var presenter = engine.Factory.Create<INotifyIconPresenter>();
            presenter.Reset();
            var folder = engine.Outlook.GetOutlookFolder(OlDefaultFolders.olFolderContacts, null);
            StoreFile.Load(folder, DataFile("contacts.xml"));
            // Forty more contacts linked to addresses (100-139) that are no favourites: the sync deletes them side by side.
            for (var i = 0; i < 40; i++)
            {
                var gone = (ContactItem)folder.Items.Add(OlItemType.olContactItem);
                gone.LastName = "Weg" + i;
                gone.UserProperties.Add("orgID", OlUserPropertyType.olText).Value = (100 + i).ToString();
                gone.UserProperties.Add("orgTable", OlUserPropertyType.olText).Value = "Adressen";
                gone.Save();
            }
            engine.Factory.Create<IOutlookBaseRepository>().OlFolderData.ContactsTarget = folder;
            var gateway = engine.Factory.Create<IOlContactItem>();
            gateway.SynchronizationType = SyncingType.Bulk;

            await engine.Factory.Create<IFilingService<SearchConfiguration, ImportConfiguration>>().OlSynchronizationProc(gateway);
            var result = await presenter.TaskCompletionSource.Task;

            var contacts = folder.Items.Cast<ContactItem>().ToDictionary(c => c.LastName, c => c);
            Assert.Equal("Neu AG", contacts["Alt"].CompanyName);          // Outlook newer: kept, and written to the record
            Assert.Equal("Berg KG", contacts["Berg"].CompanyName);        // database newer: Outlook updated
            Assert.Equal("Cord DB", contacts["Cord"].CompanyName);        // same time: the database wins
            Assert.Equal("4", (string)contacts["Dorn"].UserProperties["orgID"].Value);   // new favourite: created in Outlook
            Assert.False(contacts.ContainsKey("Fuchs"));                  // no longer a favourite: deleted in Outlook
            Assert.DoesNotContain(contacts.Keys, name => name.StartsWith("Weg"));
            Assert.False(contacts.ContainsKey("Ernst"));                  // contact deleted in Outlook: not created again
            Assert.True(contacts.ContainsKey("Gans"));                    // not linked: left alone

            var db = new ServerClass().Open(engine.DatabaseFile, "ADMIN", "secret");
            var addresses = db.Tables["Adressen"];
            addresses.Indexes.SetActiveIndex("ID");
            Assert.True(addresses.Find("1"));
            Assert.Equal("Neu AG", addresses.Fields["Firma"].Value);
            Assert.Contains("Von insgesamt", (string)result);
            Assert.Contains((string)result, presenter.NotifyIcon.BalloonTipText);   // the tray reports it
            Assert.Equal("OutlookFavorit", FeatureOf(db, "4"));            // promoted from OutlookFavoritNeu
            Assert.Null(FeatureOf(db, "5"));                              // the user's favourite removed
        }

        private static string FeatureOf(Database db, string addressId)
        {
            var table = db.Tables["Adressmerkmale"];
            for (table.GoTop(); !table.Eof; table.Skip())
            {
                if ((string)table.Fields["AdressID"].Value == addressId && (string)table.Fields["Wert"].Value == "ADMIN")
                    return (string)table.Fields["Merkmal"].Value;
            }
            return null;
        }
    }
}

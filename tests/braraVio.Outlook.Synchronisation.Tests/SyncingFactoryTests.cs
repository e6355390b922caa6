using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Xml.Linq;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.Contracts.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.Contracts.DataAccess.Repositories.Outlook;
using braraVio.Outlook.Synchronisation.Contracts.Factories;
using braraVio.Outlook.Synchronisation.Contracts.Gateways.Selections;
using braraVio.Outlook.Synchronisation.Contracts.Services.Modules;
using braraVio.Outlook.Synchronisation.Contracts.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.Factories;
using braraVio.Outlook.Synchronisation.Shared.Enums.Syncing;
using Microsoft.Office.Interop.Outlook;
using Xunit;
using Display = braraVio.Tests.Shared.Display;

namespace braraVio.Outlook.Synchronisation.Tests
{
    public class SyncingFactoryTests : IClassFixture<Display>
    {
        private static string DataFile(string name) => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", name);

        /// <summary>
        /// The Windsor variant of the engine, as its caller (the ePost filing service) drives it:
        /// download, compare and save of the user's favourite addresses and the contacts folder; the
        /// tray presenter reports the result.
        /// </summary>
        [Fact]
        public async Task The_syncing_factory_syncs_contacts_and_the_tray_reports_it()
        {
            // The tray icon's controls must not install a WinForms context on the test's thread (no message loop runs).
            System.Windows.Forms.WindowsFormsSynchronizationContext.AutoInstall = false;
            var file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".odb");
            File.Copy(DataFile("crm.xml"), file);
            var db = new ServerClass().Open(file, "ADMIN", "secret").NewSession();
            var outlook = new Application();
            var folder = (Folder)outlook.Session.GetDefaultFolder(OlDefaultFolders.olFolderContacts).Folders.Add("braraVio Windsor", OlDefaultFolders.olFolderContacts);
            StoreFile.Load(folder, DataFile("contacts.xml"));
            object started = null;
            ISyncingFactory factory = new SyncingFactory(parameter => started = parameter);
            try
            {
                foreach (var repository in new IOrgBaseRepository[] { factory.Instantiate<IBraraVioRepository>(), factory.Instantiate<IOrgFeatureRepository>() })
                {
                    repository.Database = db;
                    repository.Table = db.Tables["Adressen"];
                }
                foreach (var repository in new IOutlookBaseRepository[] { factory.Instantiate<IOutlookRepository>(), factory.Instantiate<IOlContactItemRepository>() })
                {
                    repository.Application = outlook;
                    repository.OlFolderData.ContactsTarget = folder;
                }
                var presenter = factory.Instantiate<INotifyIconPresenter>();
                presenter.Reset();
                var syncable = factory.Instantiate<IOlContactItem>();
                syncable.SynchronizationType = SyncingType.Bulk;
                syncable.DataType = "braraVio.Contact";
                var mappings = new Dictionary<string, string[,]>
                {
                    ["Adressen"] = new[,]
                    {
                        { "FirstName", "Default", "Vorname", "dbvarchar", "30" },
                        { "LastName", "Default", "Name", "dbvarchar", "30" },
                        { "CompanyName", "Default", "Firma", "dbvarchar", "40" },
                    }
                };

                await syncable.Download(factory.Instantiate<ISyncDataDownload<ISyncable>>(), presenter, mappings, "ADMIN");
                var (records, olItems) = await syncable.Compare(factory.Instantiate<ISyncDataComparison<ISyncable>>(), presenter, mappings);
                presenter.SubmittedNumber = olItems.Count();
                await syncable.Save(factory.Instantiate<ISyncDataSave<ISyncable>>(), records, olItems, mappings, "ADMIN", presenter);
                var result = await presenter.TaskCompletionSource.Task;

                var contacts = folder.Items.Cast<ContactItem>().ToDictionary(c => c.LastName, c => c);
                Assert.Equal("Berg KG", contacts["Berg"].CompanyName);        // database newer: Outlook updated
                Assert.Equal("Cord DB", contacts["Cord"].CompanyName);        // same time: the database wins
                Assert.Equal("5", (string)contacts["Ernst"].UserProperties["orgID"].Value);  // a favourite without contact: created in Outlook
                Assert.False(contacts.ContainsKey("Dorn"));                   // OutlookFavoritNeu is the other variant's marker
                Assert.True(contacts.ContainsKey("Gans"));                    // not linked: left alone
                Assert.Contains(presenter.SubmittedNumber + " geänderte", presenter.BalloonTipText.Replace("Datensätze synchronisiert", "geänderte"));
                Assert.Contains("Die Synchronisation der Kontakte ist abgeschlossen.", presenter.BalloonTipText);
                Assert.Equal(presenter.BalloonTipText, presenter.NotifyIcon.BalloonTipText);

                var addresses = new ServerClass().Open(file, "ADMIN", "secret").Tables["Adressen"];
                addresses.Indexes.SetActiveIndex("ID");
                Assert.True(addresses.Find("1"));
                Assert.Equal("Neu AG", addresses.Fields["Firma"].Value);     // Outlook newer: written to the record

                presenter.StartMenuItem.PerformClick();
                Assert.Equal(false, started);                                 // the tray's Start hands on to the caller's start
            }
            finally
            {
                ((IDisposable)factory).Dispose();
                File.Delete(file);
            }
        }

        /// <summary>
        /// 1,500 favourite markers are read in three batches of 500 keys that run side by side (most
        /// of them mark addresses deleted since): each batch reads its own keys, so every read gives
        /// the user's four favourite addresses once each. The batches' timing varies, so the read is
        /// repeated as successive syncs would repeat it.
        /// </summary>
        [Fact]
        public async Task More_than_500_favourite_markers_give_each_favourite_once()
        {
            var file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".odb");
            var xml = XDocument.Load(DataFile("crm.xml"));
            XElement Table(string name) => xml.Descendants("table").Single(t => (string)t.Attribute("name") == name);
            XElement Record(string oid, params (string field, object value)[] values) =>
                new XElement("record", new XAttribute("oid", oid),
                    values.Select(v => new XElement("value", new XAttribute("field", v.field), v.value)));
            for (var i = 1000; i < 2496; i++)
                Table("Adressmerkmale").Add(Record("m" + i, ("ID", 10000 + i), ("AdressID", i), ("Wert", "ADMIN"), ("Merkmal", "OutlookFavorit")));
            xml.Save(file);
            var db = new ServerClass().Open(file, "ADMIN", "secret").NewSession();
            ISyncingFactory factory = new SyncingFactory(parameter => { });
            try
            {
                var repository = factory.Instantiate<IOrgFeatureRepository>();
                repository.Database = db;
                repository.Table = db.Tables["Adressen"];
                var mappings = new KeyValuePair<string, string[,]>("Adressen", new[,] { { "LastName", "Default", "Name", "dbvarchar", "30" } });

                for (var read = 0; read < 150; read++)
                {
                    var names = (await repository.QueryAsync(mappings, "ADMIN", false, default)).Select(record => (string)record[0]);
                    Assert.Equal(new[] { "Alt", "Berg", "Cord", "Ernst" }, names.OrderBy(n => n));
                }
            }
            finally
            {
                ((IDisposable)factory).Dispose();
                File.Delete(file);
            }
        }
    }
}

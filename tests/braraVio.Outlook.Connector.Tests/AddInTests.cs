using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml.Linq;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Connector.Composition.DI;
using braraVio.Outlook.Synchronisation.API.Enums.Outlook;
using braraVio.Outlook.Synchronisation.API.Enums.Syncing;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using Microsoft.Extensions.DependencyInjection;
using Xunit;
using Ol = Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook.Connector.Tests
{
    /// <summary>
    /// The add-in in Outlook, as the CRM's macros use it: its automation object registers the CRM
    /// client (the client's database, a copy of the sync tests' one, with the user's favourite
    /// addresses) and synchronises the contacts folder.
    /// </summary>
    public sealed partial class AddInTests : IClassFixture<Office>, IDisposable
    {
        private readonly string _file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".odb");
        private readonly Office _office;
        private readonly braraVio.Interop.Data.ApplicationClass _client = new braraVio.Interop.Data.ApplicationClass();
        private readonly Ol.MAPIFolder _contacts;

        public AddInTests(Office office)
        {
            _office = office;
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "crm.xml"), _file);
            _client.OpenDatabase(_file, "ADMIN", "secret");
            _contacts = _office.Outlook.Session.GetDefaultFolder(Ol.OlDefaultFolders.olFolderContacts);
            Ol.StoreFile.Load(_contacts, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "contacts.xml"));
        }

        /// <summary>
        /// Started by Office, the add-in puts its filing pane into the active explorer, hands Office
        /// its ribbon (the filing tab) and its automation object.
        /// </summary>
        [Fact]
        public void The_add_in_starts_with_its_pane_ribbon_and_automation_object()
        {
            var pane = _office.AddIn.CustomTaskPanes.Single();
            Assert.Equal("Ablage in braraVio", pane.Title);
            Assert.Same(_office.Outlook.ActiveExplorer(), pane.Window);

            var ribbon = (Ribbon)_office.Ribbon;
            var tab = XDocument.Parse(ribbon.GetCustomUI("Microsoft.Outlook.Explorer")).Descendants().Single(e => e.Name.LocalName == "tab");
            Assert.Equal("archivetab", (string)tab.Attribute("id"));
            Assert.Equal("Ablage in braraVio", ribbon.GetLabel(new Control("archivetab")));
            Assert.IsType<Automation.Application>(_office.Automation);
        }

        /// <summary>
        /// Register connects the client; the licence check refuses the mass synchronisation, and the
        /// sync that runs behind it (as SynchronizeContacts starts it) brings the user's favourite
        /// addresses and the contacts folder together.
        /// </summary>
        [Fact]
        public void Register_connects_the_client_and_the_sync_behind_the_licence_check_fills_the_contacts_folder()
        {
            Register();
            var provider = Bootstrapper.Provider;
            _office.Run(() => provider.GetRequiredService<INotifyIconPresenter>().Reset());
            provider.GetRequiredService<IOutlookBaseRepository>().OlFolderData.ContactsTarget = (Ol.Folder)_contacts;
            var gateway = provider.GetRequiredService<IInstanceFactory>().Create<IOlContactItem>();
            gateway.SynchronizationType = SyncingType.Ignored;

            var result = _office.Run(() => ThisAddIn.FilingContext.OlSynchronizationProcAsync(gateway));

            Assert.Contains("Von insgesamt", (string)result.Result);
            var contacts = _contacts.Items.Cast<Ol.ContactItem>().ToDictionary(c => c.LastName);
            Assert.Equal("4", (string)contacts["Dorn"].UserProperties["orgID"].Value);   // a new favourite: created
            Assert.Equal("Berg KG", contacts["Berg"].CompanyName);                      // the record is newer
            var addresses = new ServerClass().Open(_file, "ADMIN", "secret").Tables["Adressen"];
            Assert.True(addresses.FindOid("a1"));
            Assert.Equal("Neu AG", addresses.Fields["Firma"].Value);                   // the contact is newer
        }

        /// <summary>
        /// Without the licence feature OSOLS the mass synchronisation stops before any item: the
        /// pane shows the missing licence and the contacts stay as they were.
        /// </summary>
        [Fact]
        public void Without_the_licence_feature_the_synchronisation_is_refused()
        {
            Register();

            _office.Run(() => _office.Automation.SynchronizeContacts(false)).Wait();

            WaitUntil(() => _office.AddIn.CustomTaskPanes.Single().Control.Controls.Cast<System.Windows.Forms.Control>().Single().GetType().Name == "MissingLicenceControl");
            Assert.Equal("Neu AG", _contacts.Items.Cast<Ol.ContactItem>().Single(c => c.LastName == "Alt").CompanyName);
            Assert.DoesNotContain(_contacts.Items.Cast<Ol.ContactItem>(), c => c.LastName == "Dorn");
        }

        /// <summary>
        /// Direct filing as the user does it: with "select first match" on, the search for the
        /// selected mail's sender positions the CRM client on the sender's address; "Direktablage"
        /// files the mail into that record once the pane shows the filing step (WPF loads its
        /// template, whose view hands the storyboard to the context): the subject, the constant and
        /// the mail as .msg document, and no other record is touched.
        /// </summary>
        [Fact]
        public void Direct_filing_files_the_selected_mail_into_the_record_that_the_search_for_its_sender_found()
        {
            var ribbon = Search(1, "searchsenderbutton");
            WaitUntil(() => _client.ActiveTable?.RecordOid == "a2");

            _office.Run(() => ribbon.OnDirectFillingClicked(new Control("directfilling")));
            var context = ThisAddIn.FilingContext;
            var step = context.Steps.OfType<IFilingFinalizer<GroupInfo, SearchConfiguration, ImportConfiguration>>().Single();
            _office.Run(() => context.GetType().GetProperty("FillingStoryBoard").SetValue(context, Activator.CreateInstance(Type.GetType("System.Windows.Media.Animation.Storyboard, PresentationFramework"))));
            // The step reports the end of the filing once each item's write is done.
            WaitUntil(() => _office.Run(() => step.IsCompleted && step.Observers.Count == 1 && step.Observers.All(o => o.State > ArchivingState.Running)));

            Assert.Equal("Speichervorgang abgeschlossen.", step.StateDescription);
            var addresses = new ServerClass().Open(_file, "ADMIN", "secret").Tables["Adressen"];
            Assert.True(addresses.FindOid("a2"));
            Assert.Equal("Angebot Kran 40 t", addresses.Fields["Betreff"].Value);
            Assert.Equal("E-Mail", addresses.Fields["Art"].Value);
            var stored = System.Text.Encoding.UTF8.GetString((byte[])addresses.Fields["Dokument"].Document.ReadData(0, 100000));
            Assert.Contains("X-Message-Class: IPM.Note", stored);
            Assert.Contains("SenderEmailAddress: bernd@berg.example", stored);
            Assert.True(addresses.FindOid("a1"));
            Assert.Equal("", Convert.ToString(addresses.Fields["Betreff"].Value));
        }

        /// <summary>
        /// The search for a received mail's recipients (their SMTP addresses) positions the client
        /// on the address of a recipient, the mail's sender being unknown.
        /// </summary>
        [Fact]
        public void The_search_for_a_received_mails_recipients_finds_the_recipients_record()
        {
            Search(3, "searchrecipientbutton");
            WaitUntil(() => _client.ActiveTable?.RecordOid == "a2");
        }

        /// <summary>
        /// A match in a detail table, a contact person, names its root by the label of its master
        /// record: the address it belongs to (its first field, the ID).
        /// </summary>
        [Fact]
        public void A_match_in_a_detail_table_reads_its_master_records_label_as_root_expression()
        {
            Register();
            var record = Bootstrapper.Provider.GetRequiredService<IInstanceFactory>().Create<IRecordInfo<GroupInfo>>();
            record.TableName = "Ansprechpartner";
            record.RecordOid = "p1";
            var context = ThisAddIn.FilingContext;

            var root = _office.Run(() => context.ContextFactory.CreateMatchSelector(new[] { record }, (IStepComposer)context).Matches.Single().RootItemExpression);

            Assert.Equal("3", root);
        }

        /// <summary>
        /// A received mail queried for "to.addresses", as a field mapping of the filing asks: its
        /// recipients' addresses, not its sender's.
        /// </summary>
        [Fact]
        public void A_mails_to_addresses_are_its_recipients_addresses()
        {
            var inbox = _office.Outlook.Session.GetDefaultFolder(Ol.OlDefaultFolders.olFolderInbox);
            Ol.StoreFile.Load(inbox, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "inbox.xml"));

            var addresses = _office.Run(() =>
            {
                var message = new OutlookMessage((Ol.MailItem)inbox.Items[3]);
                message.BeginQuery();
                return message.Query("to.addresses");
            });

            Assert.Equal("bernd@berg.example;user@braravio.example", addresses);
        }

        /// <summary>
        /// Registers the client, selects the mail at the given place of the inbox file and, with
        /// "select first match" on, presses the given search button.
        /// </summary>
        private Ribbon Search(int item, string button)
        {
            Register();
            var inbox = _office.Outlook.Session.GetDefaultFolder(Ol.OlDefaultFolders.olFolderInbox);
            Ol.StoreFile.Load(inbox, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "inbox.xml"));
            var ribbon = (Ribbon)_office.Ribbon;
            _office.Run(() =>
            {
                _office.Outlook.ActiveExplorer().Select(inbox.Items[item]);
                ribbon.OnPositionFirstElementButtonClicked(new Control("positionfirstelementbutton"), true);
                ribbon.OnSearchButtonClicked(new Control(button));
            });
            return ribbon;
        }

        /// <summary>As the CRM's macro: registers the client; the add-in is connected once its filing context is.</summary>
        private void Register()
        {
            _office.Run(() => _office.Automation.Register(_client));
            WaitUntil(() => ThisAddIn.FilingContext.IsConnected && _office.Run(() => _office.Automation.IsBusy) == false);
        }

        private static void WaitUntil(Func<bool> condition)
        {
            var until = DateTime.Now.AddSeconds(30);
            while (!condition())
            {
                Assert.True(DateTime.Now < until, "timed out");
                Thread.Sleep(50);
            }
        }

        public void Dispose()
        {
            _client.Quit();
            File.Delete(_file);
        }

        private sealed class Control : Microsoft.Office.Core.IRibbonControl
        {
            public Control(string id) { Id = id; }
            public string Id { get; }
            public object Context => null;
            public string Tag => "";
        }
    }
}

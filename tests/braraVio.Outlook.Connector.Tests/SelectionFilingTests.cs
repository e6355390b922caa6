using System;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Enums.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using Xunit;
using Ol = Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook.Connector.Tests
{
    /// <summary>
    /// What the user selects in Outlook besides a mail, filed with "Direktablage": an attachment of
    /// the mail in the reading pane, a report of the inbox, contacts of the add-in's contacts folder,
    /// an appointment of the calendar; and the CRM's macro dropping its client.
    /// </summary>
    public sealed partial class AddInTests
    {
        /// <summary>
        /// After the search for the mail's sender has positioned the client, the user clicks the
        /// mail's attachment in the reading pane: it is filed into that record with its file name,
        /// the file itself and the constant, not the mail.
        /// </summary>
        [Fact]
        public void An_attachment_selected_in_the_reading_pane_is_filed_into_the_record_that_the_client_shows()
        {
            var ribbon = Search(1, "searchsenderbutton");
            WaitUntil(() => _client.ActiveTable?.RecordOid == "a2");
            var explorer = _office.Outlook.ActiveExplorer();
            _office.Run(() => explorer.SelectAttachments((Ol.Attachment)explorer.Selection[1].Attachments[1]));

            Assert.Equal("a2", FileDirectly(ribbon).RecordOid);

            var addresses = Open("Adressen", "a2");
            Assert.Equal("anfrage.txt", addresses.Fields["Dateiname"].Value);
            Assert.Equal("Anhang", addresses.Fields["Art"].Value);
            Assert.Equal("Anfrage: Kran 40 t", System.Text.Encoding.UTF8.GetString((byte[])addresses.Fields["Dokument"].Document.ReadData(0, 1000)));
            Assert.Equal("", Convert.ToString(addresses.Fields["Betreff"].Value));
        }

        /// <summary>A non-delivery report of the inbox is filed as a message: its subject, the constant, the report as document.</summary>
        [Fact]
        public void A_report_is_filed_into_the_record_that_the_client_shows()
        {
            var ribbon = Search(4, "searchsenderbutton");
            WaitUntil(() => _client.ActiveTable?.RecordOid != null);

            var addresses = Open("Adressen", FileDirectly(ribbon).RecordOid);
            Assert.Equal("Unzustellbar: Angebot Kran 40 t", addresses.Fields["Betreff"].Value);
            Assert.Equal("E-Mail", addresses.Fields["Art"].Value);
            Assert.Contains("X-Message-Class: REPORT.IPM.Note.NDR", System.Text.Encoding.UTF8.GetString((byte[])addresses.Fields["Dokument"].Document.ReadData(0, 100000)));
        }

        /// <summary>
        /// A contact of the add-in's folder linked to its address (and changed since) updates the
        /// address; an unlinked one creates an address, and the contact is linked to it.
        /// </summary>
        [Fact]
        public void A_linked_contact_updates_its_record_and_an_unlinked_one_creates_its_record()
        {
            Register();
            var contacts = _contacts.Folders["braraVio"] ?? _contacts.Folders.Add("braraVio", Ol.OlDefaultFolders.olFolderContacts);
            Ol.StoreFile.Load(contacts, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "contacts.xml"));
            var ribbon = (Ribbon)_office.Ribbon;

            _office.Run(() => _office.Outlook.ActiveExplorer().Select((object)contacts.Items[1]));
            Assert.Equal("a1", FileDirectly(ribbon).RecordOid);
            Assert.Equal("Neu AG", Open("Adressen", "a1").Fields["Firma"].Value);

            Ol.ContactItem unlinked = contacts.Items[5];
            _office.Run(() => _office.Outlook.ActiveExplorer().Select(unlinked));
            var created = Open("Adressen", FileDirectly(ribbon).RecordOid);
            Assert.Equal("Gans", created.Fields["Name"].Value);
            Assert.Equal(created.Fields["ID"].Value, unlinked.UserProperties["orgID"].Value);
        }

        /// <summary>
        /// Contacts selected together are filed one after the other, each with its own record (the
        /// newer address updates its contact), before their step tells that it is done.
        /// </summary>
        [Fact]
        public void Contacts_selected_together_are_all_filed_before_their_step_is_done()
        {
            Register();
            var contacts = _contacts.Folders["braraVio"] ?? _contacts.Folders.Add("braraVio", Ol.OlDefaultFolders.olFolderContacts);
            Ol.StoreFile.Load(contacts, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "contacts.xml"));
            Ol.ContactItem berg = contacts.Items[2];
            _office.Run(() => _office.Outlook.ActiveExplorer().Select((object)contacts.Items[1], berg, (object)contacts.Items[5]));

            ArchivingState[] statesWhenDone = null;
            PressDirectFiling((Ribbon)_office.Ribbon, step => step.PropertyChanged += (_, e) =>
            {
                if (e.PropertyName == nameof(step.StateDescription)) statesWhenDone = step.Observers.Select(o => o.State).ToArray();
            });
            WaitUntil(() => statesWhenDone != null);

            Assert.Equal(new[] { ArchivingState.Completed, ArchivingState.Completed, ArchivingState.Completed }, statesWhenDone);
            Assert.Equal("Berg KG", berg.CompanyName);
        }

        /// <summary>An appointment of the calendar linked to its activity (and changed since) updates the activity.</summary>
        [Fact]
        public void A_linked_appointment_updates_its_activity()
        {
            Register();
            var calendar = _office.Outlook.Session.GetDefaultFolder(Ol.OlDefaultFolders.olFolderCalendar);
            Ol.StoreFile.Load(calendar, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "calendar.xml"));

            _office.Run(() => _office.Outlook.ActiveExplorer().Select((object)calendar.Items[1]));
            Assert.Equal("t2", FileDirectly((Ribbon)_office.Ribbon).RecordOid);

            var activities = Open("Aktivitaeten", "t2");
            Assert.Equal("Telefonat Cord verlegt", activities.Fields["Betreff"].Value);
            Assert.Equal("Raum 2", activities.Fields["Ort"].Value);
        }

        /// <summary>The CRM's macro drops its client: the ribbon shows the add-in unconnected, and IsBusy refuses.</summary>
        [Fact]
        public void Drop_leaves_the_add_in_unconnected()
        {
            Register();

            _office.Run(() => _office.Automation.Drop(_client));

            Assert.Equal("Nicht verbunden", ((Ribbon)_office.Ribbon).GetLabel(new Control("connectionstate")));
            Assert.Throws<COMException>(() => _office.Run(() => _office.Automation.IsBusy));
        }

        /// <summary>
        /// Presses "Direktablage" on the selection; once the pane shows the new filing step, WPF loads
        /// its template, whose view hands the storyboard to the context. Waits until the item is written.
        /// </summary>
        private IFilingObserver FileDirectly(Ribbon ribbon)
        {
            var step = PressDirectFiling(ribbon);
            WaitUntil(() => _office.Run(() => step.IsCompleted && step.Observers.Count == 1 && step.Observers.All(o => o.State > ArchivingState.Running)));
            return step.Observers.Single();
        }

        /// <summary>
        /// Presses "Direktablage" on the selection and hands on the new filing step, started as the pane
        /// starts it; <paramref name="beforeStart"/> sees the step on Outlook's thread before it starts.
        /// </summary>
        private IFilingFinalizer<GroupInfo, SearchConfiguration, ImportConfiguration> PressDirectFiling(Ribbon ribbon, Action<IFilingFinalizer<GroupInfo, SearchConfiguration, ImportConfiguration>> beforeStart = null)
        {
            var context = ThisAddIn.FilingContext;
            var earlier = _office.Run(() => context.Steps.ToList());
            _office.Run(() => ribbon.OnDirectFillingClicked(new Control("directfilling")));
            IFilingFinalizer<GroupInfo, SearchConfiguration, ImportConfiguration> step = null;
            WaitUntil(() => (step = _office.Run(() => context.Steps.Except(earlier).OfType<IFilingFinalizer<GroupInfo, SearchConfiguration, ImportConfiguration>>().LastOrDefault())) != null);
            if (beforeStart != null) _office.Run(() => beforeStart(step));
            _office.Run(() => context.GetType().GetProperty("FillingStoryBoard").SetValue(context, Activator.CreateInstance(Type.GetType("System.Windows.Media.Animation.Storyboard, PresentationFramework"))));
            return step;
        }

        /// <summary>The table of the client's database file, on the record.</summary>
        private Table Open(string table, string oid)
        {
            var found = new ServerClass().Open(_file, "ADMIN", "secret").Tables[table];
            Assert.True(found.FindOid(oid));
            return found;
        }
    }
}

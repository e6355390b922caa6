using System.Linq;
using braraVio.ePost.Filing.Contexts;
using braraVio.ePost.Filing.Models;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Connector;
using Xunit;
using Ol = Microsoft.Office.Interop.Outlook;

namespace braraVio.ePost.Filing.Tests
{
    public sealed class FilingTests
    {
        /// <summary>
        /// The snapshot reads every table with its import configuration and hangs each detail
        /// table under its primary master, whose chain leads from the filing's root to the target.
        /// </summary>
        [Fact]
        public void The_snapshot_reads_the_table_tree()
        {
            using var host = new Host();
            var provider = host.Container.GetExportedValue<StructuredTableProvider>();

            provider.TakeSnapshot();

            Assert.True(provider.TryFindTable("Vorgaenge", out var cases));
            Assert.Equal("Adressen", cases.Parent.Name);
            Assert.True(cases.IsMessageImportTable);
            Assert.Equal(new[] { "Notizen", "Vorgaenge" }, provider.ImportTables.Select(t => t.Name).OrderBy(n => n));
            Assert.Equal(new[] { "Adressen" }, provider.ImportNodeTables.Select(t => t.Name));
        }

        /// <summary>
        /// A match in a detail table names its root by the label of its master record, the
        /// address the case belongs to, whichever address the session shows.
        /// </summary>
        [Fact]
        public void A_match_in_a_detail_table_reads_its_master_records_label_as_root_expression()
        {
            using var host = new Host();
            host.Container.GetExportedValue<StructuredTableProvider>().TakeSnapshot();
            var cases = host.Client.Database.Tables["Vorgaenge"];
            Assert.True(cases.FindOid("v1"));
            var step = host.Container.GetExportedValue<ContextFactory>().CreateMatchSelector(new[] { new RecordInfo(cases) });
            Assert.True(host.Client.Database.Tables["Adressen"].FindOid("a1"));

            Assert.Equal("Cord", step.Matches.Single().RootItemExpression);
        }

        /// <summary>
        /// A mail selected in Outlook is filed as a new case of the address: its fields by the
        /// table's ImportConfiguration, the mail itself as the case's document.
        /// </summary>
        [Fact]
        public async System.Threading.Tasks.Task A_mail_is_filed_into_a_new_record_by_the_import_configuration()
        {
            using var host = new Host();
            var provider = host.Container.GetExportedValue<StructuredTableProvider>();
            provider.TakeSnapshot();
            provider.TryFindTable("Vorgaenge", out var cases);
            var explorer = host.Outlook.ActiveExplorer();
            explorer.Select(host.Outlook.Session.GetDefaultFolder(Ol.OlDefaultFolders.olFolderInbox).Items[1]);
            var mail = host.Selection.SelectedElements.OfType<IFileable>().Single();
            ThisAddIn.FilingContext.StoreMessageAsDocument = true;
            var observer = new FilingObserver(mail);

            await host.Container.GetExportedValue<FilingService>().OrgSynchronizationProc(
                new Blueprint { Table = cases, Position = CursorPosition.Parent, RecordOid = "a1" }, new[] { observer }, null);

            Assert.Equal(ArchivingState.Completed, observer.State);
            var filed = new ServerClass().Open(host.DatabaseFile, "ADMIN", "secret").Tables["Vorgaenge"];
            filed.GoTop();
            Assert.Equal("1", filed.Fields["AdressID"].Value);
            Assert.Equal("Ihr Angebot", filed.Fields["Betreff"].Value);
            Assert.Equal("bernd@berg.example", filed.Fields["Absender"].Value);
            Assert.Equal("E-Mail", filed.Fields["Art"].Value);
            var stored = System.Text.Encoding.UTF8.GetString((byte[])filed.Fields["Dokument"].Document.ReadData(0, 100000));
            Assert.Contains("Subject: Ihr Angebot", stored);
        }

        /// <summary>
        /// A table whose import configuration has no type for mails takes none: the filing fails
        /// and tells the observer why.
        /// </summary>
        [Fact]
        public async System.Threading.Tasks.Task A_table_without_an_import_type_for_mails_is_refused()
        {
            using var host = new Host();
            var provider = host.Container.GetExportedValue<StructuredTableProvider>();
            provider.TakeSnapshot();
            provider.TryFindTable("Notizen", out var notes);
            host.Outlook.ActiveExplorer().Select(host.Outlook.Session.GetDefaultFolder(Ol.OlDefaultFolders.olFolderInbox).Items[1]);
            var observer = new FilingObserver(host.Selection.SelectedElements.OfType<IFileable>().Single());

            await host.Container.GetExportedValue<FilingService>().OrgSynchronizationProc(
                new Blueprint { Table = notes, Position = CursorPosition.Direct, RecordOid = "" }, new[] { observer }, null);

            Assert.Equal(ArchivingState.Failed, observer.State);
            Assert.Equal("Import configuration missing for type 'braraVio.Message'.", observer.Errors.Single().Message);
        }
    }
}

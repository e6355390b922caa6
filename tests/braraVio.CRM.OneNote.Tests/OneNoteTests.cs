/*
 * Tests the CRM OneNote component through DbRepository, which is not public. Repository creates it
 * with the CRM application, Call invokes its non-public instance methods, and Field reads its
 * non-public fields. The tests call these in the order the option windows' events do: initialize
 * the options, set the target section, read the record or settings, and then create the page.
 * Start gives each test a fresh folder with its own database and notebooks. Results are checked in
 * OneNote's page XML and in the CRM tables.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using braraVio.Interop.Data;
using braraVio.Tests.Shared;
using Xunit;
using ON = Microsoft.Office.Interop.OneNote;

namespace braraVio.CRM.OneNote.Tests
{
    public class OneNoteTests
    {
        private static readonly XNamespace One = "http://schemas.microsoft.com/office/onenote/2013/onenote";
        /// <summary>
        /// The OneNote section ID that the tests use as the target section and that quick filing is
        /// expected to return.
        /// </summary>
        private const string Cards = "{5C2D6B1A-3E4F-4A5B-8C7D-9E0F1A2B3C4D}{1}{B0}";

        // The installed OneNote (its version key) in a registry of the tests' own.
        static OneNoteTests() => OneNoteData.UseOwnRegistry();

        // A CRM client on a copy of the example database, showing the table, and OneNote on a copy of the notebooks.
        private static ApplicationClass Start(string table, out string notebooks)
        {
            var folder = OneNoteData.NewFolder();
            // The notebooks file's path is handed out so a test can compare its contents before
            // and after.
            notebooks = Path.Combine(folder, "notebooks.xml");
            var crm = new ApplicationClass();
            crm.OpenDatabase(Path.Combine(folder, "crm.odb"), "ADMIN", "secret");
            // The chosen table is shown in the client, and the tests then work with that table's
            // current record.
            crm.ShowTable(crm.Database.Tables[table]);
            return crm;
        }

        // The repository the COM class makes, and its members below the option windows, as the windows' events call them.
        private static object Repository(ApplicationClass crm) => Activator.CreateInstance(typeof(ComInterface).Assembly.GetType("braraVio.CRM.OneNote.DbRepository", true), crm);
        private static object Call(object target, string method, params object[] arguments)
            => target.GetType().GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(target, arguments);
        private static T Field<T>(object target, string field) => (T)target.GetType().GetField(field, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(target);

        private static XElement Page(string id)
        {
            // GetPageContent hands back the page as an XML string; its root is the Page element.
            new ON.Application().GetPageContent(id, out var xml);
            return XElement.Parse(xml);
        }

        [Fact]
        public void RecordCard_HoldsTheAddressItsContactsAndActivities_AndStaysBehindTheLicence()
        {
            var crm = Start("Adressen", out _);
            var repository = Repository(crm);
            Call(repository, "InitializeRecordCardOptions");
            // The options object is read back from the repository and its section is set, as the
            // window would set it.
            var options = Field<RecordCardOptions>(repository, "_rcOptions");
            options.CurrentOneNoteSection = Cards;
            Assert.True(options.ProcessList.Single().IsSelected);
            Assert.Equal(new[] { "Telefonat", "Besuch" }, options.ActivityTypes.Select(t => t.Name));   // the list variable lt_AktivitaetenTyp

            // GetRecords takes the current address's OID and fills the _on string fields with the
            // fragments checked below.
            Call(repository, "GetRecords", crm.Database.Tables["Adressen"].RecordOid);
            Assert.Contains(">Muster GmbH</a>", Field<string>(repository, "_onAddress"));
            Assert.Contains("030 1234567", Field<string>(repository, "_onAddressTelEmail"));
            Assert.Contains("Branche, ", Field<string>(repository, "_onAddressAttributes"));
            var contacts = Field<string>(repository, "_onContactsXml");
            Assert.Contains(">Erika Muster</a>", contacts);
            Assert.Contains("Newsletter, ja", contacts);
            Assert.DoesNotContain("Max Alt", contacts);   // retired
            var activities = Field<string>(repository, "_onActivitiesXml");
            Assert.Contains(">Angebot Fräsmaschine</a>", activities);
            Assert.Contains(">Anfrage zur Fräsmaschine</a>", activities);

            // The licence server refuses: the page shows the warning, and no card is stored in the address.
            Call(repository, "CreateOneNotePage", true, false);
            // Element returns the first Page in the Cards section, which is taken as the page just
            // created.
            new ON.Application().GetHierarchy(Cards, ON.HierarchyScope.hsPages, out var hierarchy);
            var page = Page((string)XElement.Parse(hierarchy).Element(One + "Page").Attribute("ID"));
            Assert.Equal("Muster GmbH", (string)page.Attribute("name"));
            Assert.Contains(page.Descendants(One + "T"), t => t.Value.Contains("OSONT"));
            // An empty OneNoteKarteikarteID shows that no card ID was stored after the licence
            // refusal.
            Assert.Equal("", crm.Database.Tables["Adressen"].Fields["OneNoteKarteikarteID"].Value);
        }

        [Fact]
        public void Activity_GetsANewPage_AndThePageLinkLandsInTheRecord()
        {
            var crm = Start("Aktivitaeten", out _);
            var repository = Repository(crm);
            Call(repository, "InitializeActivityOptions");
            Field<ActivityOptions>(repository, "_aOptions").CurrentOneNoteSection = Cards;
            // The method name is used exactly as it stands in the repository. The call sits
            // between initializing the options and creating the page, as in the window's flow.
            Call(repository, "GetActivitySettins");
            Call(repository, "CreateActivityPage", true);

            // OneNote shows the new page: the activity's subject, linked to the record, and its memo.
            ON.Window window = new ON.Application().Windows.Cast<ON.Window>().Single();
            var page = Page(window.CurrentPageId);
            // The window's current section must be Cards, so the new page was made there and
            // opened.
            Assert.Equal(Cards, window.CurrentSectionId);
            Assert.Equal("Anfrage zur Fräsmaschine", (string)page.Attribute("name"));
            Assert.Contains("Table=Aktivitaeten&OID=f6a7b8c9d0e14f2a3b4c5d6e7f8091a2", page.Element(One + "Title").Value);
            Assert.Contains(page.Descendants(One + "T"), t => t.Value == "Wünscht ein Angebot bis Freitag.");

            new ON.Application().GetHyperlinkToObject(window.CurrentPageId, "", out var link);
            var activity = crm.Database.Tables["Aktivitaeten"];
            // FindOid moves the table to the activity before its Dokument field is read.
            activity.FindOid("f6a7b8c9d0e14f2a3b4c5d6e7f8091a2");
            Assert.Equal(link, activity.Fields["Dokument"].Document.LinkName);
        }

        [Fact]
        public void QuickFiling_HandsOverTheSectionThatTheUserChose()
        {
            Start("Adressen", out _);
            // The section path is put into ONENOTE_QUICKFILING_SECTION before OneNoteActions is
            // created. The test expects it to be resolved to the Cards section ID.
            Environment.SetEnvironmentVariable("ONENOTE_QUICKFILING_SECTION", "Kunden/Karteikarten");
            try
            {
                var chosen = new System.Threading.ManualResetEventSlim();
                var actions = new OneNoteActions(new ON.Application(), IntPtr.Zero, OneNoteActions.WindowTypeEnum.RecordCard);
                actions.SectionSelected += (sender, e) => chosen.Set();
                // The handler is attached only after the constructor returns, so SectionSelected
                // must come later. Without it, Wait gives false after 5 seconds and the test
                // fails.
                Assert.True(chosen.Wait(5000));
                Assert.Equal(Cards, actions.SelectedItem);
            }
            finally
            {
                // The variable is cleared even when an assertion fails, so it cannot carry over to
                // other tests.
                Environment.SetEnvironmentVariable("ONENOTE_QUICKFILING_SECTION", null);
            }
        }

        [Fact]
        public void Activity_WithoutASection_MakesNoPage()
        {
            var crm = Start("Aktivitaeten", out var notebooks);
            // Reading the notebooks file beforehand lets the test prove later that nothing was
            // added.
            var before = File.ReadAllText(notebooks);
            var repository = Repository(crm);
            Call(repository, "InitializeActivityOptions");
            Call(repository, "GetActivitySettins");
            // No section was ever set here, so the page call must leave the notebooks file
            // unchanged and the activity's Dokument null.
            Call(repository, "CreateActivityPage", true);

            Assert.Equal(before, File.ReadAllText(notebooks));
            Assert.Null(crm.Database.Tables["Aktivitaeten"].Fields["Dokument"].Document);
        }
    }
}

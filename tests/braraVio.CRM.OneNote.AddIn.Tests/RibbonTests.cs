/*
 * One end-to-end test for the OneNote add-in. Starting OneNote connects the add-in, and the test
 * reads the ribbon's tab label and button image. It then presses the new-activity button before
 * and after a CRM application is registered. Once registered, the press writes an Aktivitaeten
 * record whose Dokument links to OneNote's current page, and that page gets text linking back to
 * the record's OID.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using braraVio.Interop.Data;
using Microsoft.Office.Core;
using Microsoft.Office.Interop.OneNote;
using braraVio.Tests.Shared;
using Xunit;
using CrmApplication = braraVio.Interop.Data.ApplicationClass;

namespace braraVio.CRM.OneNote.AddIn.Tests
{
    public class RibbonTests
    {
        /// <summary>
        /// The OneNote 2013 page schema namespace; page text is found as its T elements.
        /// </summary>
        private static readonly XNamespace One = "http://schemas.microsoft.com/office/onenote/2013/onenote";

        // The installed OneNote and the add-in's registration, in a registry of the tests' own.
        static RibbonTests() => OneNoteData.UseOwnRegistry();

        [Fact]
        public void CurrentPageNewActivity_CreatesAnActivityWithThePageLink_OnceTheCrmIsRegistered()
        {
            var folder = OneNoteData.NewFolder();

            // OneNote starts and connects the add-in (OnConnection), which loads its ribbon.
            var oneNote = new Microsoft.Office.Interop.OneNote.ApplicationClass();
            // Single checks that exactly one OneNoteAddIn is among OneNote's COM add-ins.
            var addIn = ((COMAddIns)oneNote.COMAddIns).Cast<OneNoteAddIn>().Single();
            Assert.Equal("braraVio", addIn.Ribbon.Label("tabBraraVio"));
            Assert.True(addIn.Ribbon.Image("buttonCurrentSiteNewActivity").Length > 0);

            // Without a CRM the activity buttons stay disabled.
            Assert.False(addIn.Ribbon.Press("buttonCurrentSiteNewActivity"));

            var crm = new CrmApplication();
            crm.OpenDatabase(Path.Combine(folder, "crm.odb"), "ADMIN", "secret");
            ((Ribbon)addIn.Object).RegisterApplication(crm);
            // Press now returns true because a CRM application has been registered with the
            // ribbon.
            Assert.True(addIn.Ribbon.Press("buttonCurrentSiteNewActivity"));

            var pageId = oneNote.Windows.Cast<Window>().Single().CurrentPageId;
            // The empty second argument asks for a link to the page itself; this is what Dokument
            // must hold.
            oneNote.GetHyperlinkToObject(pageId, "", out var link);
            var activities = crm.Database.Tables["Aktivitaeten"];
            // GoBottom moves to the last record, which the test takes as the activity just
            // written.
            activities.GoBottom();
            Assert.Equal("Besprechung Muster GmbH", activities.Fields["Betreff"].Value);
            Assert.Equal("Intern", activities.Fields["Typ"].Value);
            Assert.Equal(link, activities.Fields["Dokument"].Document.LinkName);

            // The page links back to the activity.
            oneNote.GetPageContent(pageId, out var xml);
            // The back link must appear in the page's text as Table=Aktivitaeten&OID= followed by
            // the activity's record OID.
            Assert.Contains(XElement.Parse(xml).Descendants(One + "T"), t => t.Value.Contains("Table=Aktivitaeten&OID=" + activities.RecordOid));
        }
    }
}

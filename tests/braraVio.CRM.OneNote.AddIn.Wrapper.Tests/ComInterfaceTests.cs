/*
 * Tests the wrapper's COM class. Given an open CRM application, SetOneNoteReference finds the
 * OneNote add-in and registers the application with it, which enables the new-activity button. A
 * null application throws ArgumentNullException and leaves IsOneNoteReferenceSet false.
 */
using System;
using System.IO;
using System.Linq;
using Microsoft.Office.Core;
using Microsoft.Office.Interop.OneNote;
using braraVio.Tests.Shared;
using Xunit;
using CrmApplication = braraVio.Interop.Data.ApplicationClass;

namespace braraVio.CRM.OneNote.AddIn.Wrapper.Tests
{
    public class ComInterfaceTests
    {

        // The installed OneNote and the add-in's registration, in a registry of the tests' own.
        static ComInterfaceTests() => OneNoteData.UseOwnRegistry();

        [Fact]
        public void SetOneNoteReference_FindsTheAddIn_AndRegistersTheApplication()
        {
            var folder = OneNoteData.NewFolder();
            var crm = new CrmApplication();
            crm.OpenDatabase(Path.Combine(folder, "crm.odb"), "ADMIN", "secret");

            var wrapper = new ComInterface();
            wrapper.SetOneNoteReference(crm);

            Assert.True(wrapper.IsOneNoteReferenceSet);
            // A fresh OneNote Application object is used only to reach the add-in list. Single
            // requires exactly one OneNoteAddIn in it.
            var addIn = ((COMAddIns)new Microsoft.Office.Interop.OneNote.ApplicationClass().COMAddIns).Cast<OneNoteAddIn>().Single();
            Assert.True(addIn.Ribbon.IsEnabled("buttonCurrentSiteNewActivity"));
        }

        [Fact]
        public void SetOneNoteReference_WithoutApplication_Throws()
        {
            var wrapper = new ComInterface();
            Assert.Throws<ArgumentNullException>(() => wrapper.SetOneNoteReference(null));
            // The failed call must not leave the reference flag set.
            Assert.False(wrapper.IsOneNoteReferenceSet);
        }
    }
}

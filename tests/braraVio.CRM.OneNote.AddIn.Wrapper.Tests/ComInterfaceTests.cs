using System;
using System.IO;
using System.Linq;
using Microsoft.Office.Core;
using Microsoft.Office.Interop.OneNote;
using Xunit;
using CrmApplication = braraVio.Interop.Data.ApplicationClass;

namespace braraVio.CRM.OneNote.AddIn.Wrapper.Tests
{
    public class ComInterfaceTests
    {
        private static readonly string Data = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data");

        static ComInterfaceTests()
        {
            // The installed OneNote and the add-in's registration, in a registry of the tests' own.
            var registry = Path.Combine(Path.GetTempPath(), "onenote-registry-" + Guid.NewGuid().ToString("N"));
            Copy(Path.Combine(Data, "registry"), registry);
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", registry);
        }

        private static void Copy(string from, string to)
        {
            Directory.CreateDirectory(to);
            foreach (var file in Directory.GetFiles(from)) File.Copy(file, Path.Combine(to, Path.GetFileName(file)));
            foreach (var folder in Directory.GetDirectories(from)) Copy(folder, Path.Combine(to, Path.GetFileName(folder)));
        }

        [Fact]
        public void SetOneNoteReference_FindsTheAddIn_AndRegistersTheApplication()
        {
            var folder = Path.Combine(Path.GetTempPath(), "onenote-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            File.Copy(Path.Combine(Data, "crm.odb"), Path.Combine(folder, "crm.odb"));
            File.Copy(Path.Combine(Data, "notebooks.xml"), Path.Combine(folder, "notebooks.xml"));
            Environment.SetEnvironmentVariable("ONENOTE_NOTEBOOKS", Path.Combine(folder, "notebooks.xml"));
            var crm = new CrmApplication();
            crm.OpenDatabase(Path.Combine(folder, "crm.odb"), "ADMIN", "secret");

            var wrapper = new ComInterface();
            wrapper.SetOneNoteReference(crm);

            Assert.True(wrapper.IsOneNoteReferenceSet);
            var addIn = ((COMAddIns)new Microsoft.Office.Interop.OneNote.ApplicationClass().COMAddIns).Cast<OneNoteAddIn>().Single();
            Assert.True(addIn.Ribbon.IsEnabled("buttonCurrentSiteNewActivity"));
        }

        [Fact]
        public void SetOneNoteReference_WithoutApplication_Throws()
        {
            var wrapper = new ComInterface();
            Assert.Throws<ArgumentNullException>(() => wrapper.SetOneNoteReference(null));
            Assert.False(wrapper.IsOneNoteReferenceSet);
        }
    }
}

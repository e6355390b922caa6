using System;
using System.IO;

namespace braraVio.Tests.Shared
{
    /// <summary>
    /// The OneNote tests' data (tests/braraVio.CRM.OneNote.Tests/Data): the installed OneNote and the
    /// add-in's registration in a registry of the tests' own, and for each test a copy of the example
    /// CRM database and of the notebooks that the OneNote stand-in reads. Linked into the three OneNote
    /// test projects.
    /// </summary>
    internal static class OneNoteData
    {
        private static readonly string Data = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data");

        /// <summary>Points Mono's registry at a copy of Data/registry; called before anything reads the registry.</summary>
        public static void UseOwnRegistry()
        {
            var registry = Path.Combine(Path.GetTempPath(), "onenote-registry-" + Guid.NewGuid().ToString("N"));
            Copy(Path.Combine(Data, "registry"), registry);
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", registry);
        }

        /// <summary>A new folder with copies of crm.odb and notebooks.xml; OneNote (ONENOTE_NOTEBOOKS) reads this copy of the notebooks.</summary>
        public static string NewFolder()
        {
            var folder = Path.Combine(Path.GetTempPath(), "onenote-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            File.Copy(Path.Combine(Data, "crm.odb"), Path.Combine(folder, "crm.odb"));
            File.Copy(Path.Combine(Data, "notebooks.xml"), Path.Combine(folder, "notebooks.xml"));
            Environment.SetEnvironmentVariable("ONENOTE_NOTEBOOKS", Path.Combine(folder, "notebooks.xml"));
            return folder;
        }

        private static void Copy(string from, string to)
        {
            Directory.CreateDirectory(to);
            foreach (var file in Directory.GetFiles(from)) File.Copy(file, Path.Combine(to, Path.GetFileName(file)));
            foreach (var folder in Directory.GetDirectories(from)) Copy(folder, Path.Combine(to, Path.GetFileName(folder)));
        }
    }
}

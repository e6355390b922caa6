// Stand-in for OneNote as the host of its COM add-ins: it starts the OneNote stand-in on a notebook
// file (the setting ONENOTE_NOTEBOOKS), so that the add-ins registered with OneNote connect and
// load their ribbons, lists the ribbon, and presses the named buttons as the user would (a button
// that its add-in reports disabled cannot be pressed). With --crm the CRM client starts beside it
// on a database, as a user who works in both: it creates its OneNote connector by ProgId and hands
// it the client Application (the connector's method, e.g. 105's SetOneNoteReference). At the end
// it shows the page that OneNote's window shows and closes OneNote, as OneNote closes its add-ins.
//   OneNoteHost <notebook file> [--crm <database file> <user> <password> <ProgId> <method>] [<button id>]...
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using Microsoft.Office.Core;
using Microsoft.Office.Interop.OneNote;

namespace OneNoteHost
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            if (args.Length < 1)
            {
                Console.Error.WriteLine("Usage: OneNoteHost <notebook file> [--crm <database file> <user> <password> <ProgId> <method>] [<button id>]...");
                return 1;
            }
            Environment.SetEnvironmentVariable("ONENOTE_NOTEBOOKS", System.IO.Path.GetFullPath(args[0]));
            var buttons = args.Skip(1).ToList();

            var oneNote = new ApplicationClass();
            var addIns = ((COMAddIns)oneNote.COMAddIns).Cast<OneNoteAddIn>().Where(a => a.Connect).ToList();
            foreach (var addIn in addIns)
            {
                Console.WriteLine("Add-in {0} ({1}): connected", addIn.ProgId, addIn.Description);
                if (addIn.Ribbon == null) continue;
                foreach (var id in addIn.Ribbon.ControlIds.Where(id => id.StartsWith("tab", StringComparison.Ordinal)))
                    Console.WriteLine("  tab {0}: {1}", id, addIn.Ribbon.Label(id));
            }

            braraVio.Interop.Data.ApplicationClass crm = null;
            if (buttons.Count >= 6 && buttons[0] == "--crm")
            {
                crm = new braraVio.Interop.Data.ApplicationClass();
                crm.OpenDatabase(buttons[1], buttons[2], buttons[3]);
                object connector = Microsoft.VisualBasic.Interaction.CreateObject(buttons[4]);
                Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateCall(connector, null, buttons[5], new object[] { crm }, null, null, null, true);
                Console.WriteLine("CRM client: {0}.{1}(Application) done", buttons[4], buttons[5]);
                buttons = buttons.Skip(6).ToList();
            }

            int exitCode = 0;
            foreach (var id in buttons)
            {
                var ribbon = addIns.Select(a => a.Ribbon).FirstOrDefault(r => r != null && r.ControlIds.Contains(id));
                if (ribbon == null)
                {
                    Console.Error.WriteLine("No ribbon has a button '{0}'.", id);
                    exitCode = 2;
                    continue;
                }
                Console.WriteLine(ribbon.Press(id) ? "Pressed {0}" : "{0} is disabled", id);
            }

            foreach (Window window in oneNote.Windows)
            {
                if (string.IsNullOrEmpty(window.CurrentPageId)) continue;
                oneNote.GetPageContent(window.CurrentPageId, out string xml);
                var page = XElement.Parse(xml);
                XNamespace one = page.Name.Namespace;
                Console.WriteLine("Current page: {0}", (string)page.Attribute("name"));
                foreach (var text in page.Elements(one + "Outline").Descendants(one + "T"))
                    Console.WriteLine("  {0}", text.Value);
            }

            foreach (var addIn in addIns) addIn.Connect = false;
            crm?.Quit();
            return exitCode;
        }
    }
}

// Stand-in for Outlook as the host of its VSTO add-in: it starts the Outlook stand-in (the contacts
// folder filled from a file, if one is given), creates the add-in of its folder as Office does (the
// class marked as the start object, with the runtime's factory and Outlook's application), starts
// it, asks it for its ribbon and its automation object, and prints the ribbon's tab. As the CRM
// client's macro does, it opens the CRM client on a database and registers it with the automation
// object, then calls the automation object's methods (SynchronizeContacts shows its messages;
// SynchronizeContact takes a table of the database). At the end it lists the contacts folder and
// quits Outlook, which shuts the add-in down.
//   OutlookHost <database file> <user> <password> [--contacts <contacts.xml>] [<method> [<table>[:<record OID>]]]...
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;
using System.Xml.Linq;
using Microsoft.Office.Core;
using Microsoft.Office.Interop.Outlook;
using Microsoft.Office.Tools;
using Microsoft.VisualStudio.Tools.Applications.Runtime;

namespace OutlookHost
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            if (args.Length < 3)
            {
                Console.Error.WriteLine("Usage: OutlookHost <database file> <user> <password> [--contacts <contacts.xml>] [<method> [<table>[:<record OID>]]]...");
                return 1;
            }
            var calls = args.Skip(3).ToList();

            var outlook = new Application();
            var contacts = outlook.Session.GetDefaultFolder(OlDefaultFolders.olFolderContacts);
            if (calls.Count >= 2 && calls[0] == "--contacts")
            {
                StoreFile.Load(contacts, calls[1]);
                calls = calls.Skip(2).ToList();
            }

            var addIn = LoadAddIn(outlook);
            Console.WriteLine("Add-in {0}: started", addIn.GetType().FullName);
            var ribbon = addIn.CreateRibbonExtensibilityObject();
            PrintRibbon(ribbon);
            var automation = addIn.RequestComAddInAutomationService();
            Console.WriteLine("Automation object: {0}", automation.GetType().FullName);
            var panes = (IEnumerable<CustomTaskPane>)addIn.GetType().GetField("CustomTaskPanes", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(addIn);
            foreach (var pane in panes) Console.WriteLine("Task pane '{0}' in the explorer: {1}", pane.Title, pane.Control.Controls.Cast<System.Windows.Forms.Control>().FirstOrDefault()?.GetType().Name);

            var crm = new braraVio.Interop.Data.ApplicationClass();
            crm.OpenDatabase(args[0], args[1], args[2]);
            ((dynamic)automation).Register(crm);
            // Register returns while the add-in still connects; the user sees it done when the
            // filing pane shows the connection (its context is connected).
            var filing = panes.Select(p => p.Control.Controls.Cast<System.Windows.Forms.Control>().FirstOrDefault()).FirstOrDefault();
            var context = filing?.GetType().GetProperty("FilingContext")?.GetValue(filing);
            var connecting = DateTime.Now.AddSeconds(30);
            while (context != null && !(bool)context.GetType().GetProperty("IsConnected").GetValue(context) && DateTime.Now < connecting)
                Pump();
            Console.WriteLine("CRM client registered: {0}; connectionstate: {1}", args[0],
                ribbon.GetType().GetMethod("GetLabel").Invoke(ribbon, new object[] { new Control("connectionstate") }));

            for (var i = 0; i < calls.Count; i++)
            {
                var method = calls[i];
                object argument = true;
                if (method == "SynchronizeContact" || method == "SynchronizeAppointment")
                {
                    // <table>:<record OID>: the user stands on that record of the table.
                    var target = calls[++i].Split(':');
                    var table = crm.Database.Tables[target[0]];
                    if (target.Length > 1) table.FindOid(target[1]);
                    argument = table;
                }
                var call = (Task)automation.GetType().GetMethod(method).Invoke(automation, new[] { argument });
                try
                {
                    while (!call.IsCompleted) Pump();
                    call.Wait();
                    // The call returns once the sync has started; the CRM's macro waits while the
                    // add-in reports it busy.
                    var until = DateTime.Now.AddSeconds(60);
                    while (((dynamic)automation).IsBusy && DateTime.Now < until) Pump();
                    Console.WriteLine("{0}: done", method);
                }
                catch (AggregateException e)
                {
                    Console.WriteLine("{0}: {1}", method, e.InnerException.Message);
                }
            }
            foreach (var pane in panes) Console.WriteLine("Task pane '{0}' shows: {1}", pane.Title, pane.Control.Controls.Cast<System.Windows.Forms.Control>().FirstOrDefault()?.GetType().Name);

            Console.WriteLine("Contacts folder:");
            foreach (ContactItem contact in contacts.Items)
                Console.WriteLine("  {0} ({1}) orgID={2}", contact.FullName, contact.CompanyName, contact.UserProperties.Find("orgID")?.Value);

            outlook.Quit();
            addIn.OnShutdown();
            crm.Quit();
            return 0;
        }

        /// <summary>Outlook's UI thread runs its message loop while the user waits: the add-in's awaits come back on it.</summary>
        private static void Pump()
        {
            System.Windows.Forms.Application.DoEvents();
            System.Threading.Thread.Sleep(20);
        }

        /// <summary>As Office does: the add-in's start object, created with the runtime's factory and the host's objects.</summary>
        private static IOfficeAddIn LoadAddIn(Application outlook)
        {
            var folder = AppDomain.CurrentDomain.BaseDirectory;
            var type = Directory.GetFiles(folder, "braraVio.*.dll").Select(Assembly.LoadFrom)
                .SelectMany(a => { try { return a.GetTypes(); } catch (ReflectionTypeLoadException e) { return e.Types.Where(t => t != null).ToArray(); } })
                .First(t => t.GetCustomAttribute<StartupObjectAttribute>() != null);
            var addIn = (IOfficeAddIn)Activator.CreateInstance(type, new Microsoft.Office.Tools.Outlook.Factory(), new HostItems(outlook));
            addIn.Initialize();
            addIn.InitializeDataBindings();
            addIn.FinishInitialization();
            return addIn;
        }

        private static void PrintRibbon(IRibbonExtensibility ribbon)
        {
            var xml = XDocument.Parse(ribbon.GetCustomUI("Microsoft.Outlook.Explorer"));
            XNamespace ui = xml.Root.Name.Namespace;
            var label = ribbon.GetType().GetMethod("GetLabel");
            foreach (var element in xml.Descendants().Where(e => e.Attribute("getLabel") != null))
            {
                var id = (string)element.Attribute("id");
                var depth = element.Name == ui + "tab" ? "" : element.Name == ui + "group" ? "  " : "    ";
                Console.WriteLine("{0}{1} {2}: {3}", depth, element.Name.LocalName, id, label.Invoke(ribbon, new object[] { new Control(id) }));
            }
        }

        private sealed class HostItems : IServiceProvider
        {
            private readonly Application _outlook;
            public HostItems(Application outlook) { _outlook = outlook; }
            public object GetService(Type serviceType) => serviceType == typeof(Application) ? _outlook : null;
        }

        private sealed class Control : IRibbonControl
        {
            public Control(string id) { Id = id; }
            public string Id { get; }
            public object Context => null;
            public string Tag => "";
        }
    }
}

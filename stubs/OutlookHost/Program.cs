// Stand-in for Outlook as the host of its VSTO add-in: it starts the Outlook stand-in (the add-in's
// contacts folder, the "braraVio" subfolder of the contacts, the inbox and the calendar filled from
// files, if given), creates the add-in of its folder as Office does (the class marked as the start
// object, with the runtime's factory and Outlook's application), starts it, asks it for its ribbon and its
// automation object, and prints the ribbon's tab. As the CRM client's macro does, it opens the CRM
// client on a database and registers it with the automation object, then runs the steps: a named
// method of the automation object, called as the CRM's macro calls it (SynchronizeContacts shows its
// messages; SynchronizeContact takes a table of the database; Drop the client; IsBusy is read), the
// selection of an item of the inbox or of the named folder (@select [contacts:|calendar:]<n>, by
// position), the selection of the n-th attachment of the selected mail in the reading pane
// (@attachment <n>), or a press of a named button of the ribbon (@press <id>; a toggle button
// changes its state, <id>:on or <id>:off presses it only when it is not so). Mono has no WPF:
// where WPF would show a filing step in the pane, the host loads that step's template as the pane's
// view does (the view hands its storyboard to the filing context). At the end it lists the contacts
// folder, the calendar and the inbox and quits Outlook, which shuts the add-in down.
//   OutlookHost <database file> <user> <password> [--contacts <contacts.xml>] [--inbox <mails.xml>] [--calendar <appointments.xml>]
//               [<method> [<table>[:<record OID>]] | @select [contacts:|calendar:]<n> | @attachment <n> | @press <ribbon control id>[:on|:off]]...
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
                Console.Error.WriteLine("Usage: OutlookHost <database file> <user> <password> [--contacts <contacts.xml>] [--inbox <mails.xml>] [--calendar <appointments.xml>] [<method> [<table>[:<record OID>]] | @select [contacts:|calendar:]<n> | @attachment <n> | @press <ribbon control id>[:on|:off]]...");
                return 1;
            }
            var calls = args.Skip(3).ToList();

            var outlook = new Application();
            // The add-in syncs the "braraVio" subfolder of the contacts (054 OlApplication.GetOutlookFolder).
            var contactsRoot = outlook.Session.GetDefaultFolder(OlDefaultFolders.olFolderContacts);
            var contacts = contactsRoot.Folders["braraVio"] ?? contactsRoot.Folders.Add("braraVio", OlDefaultFolders.olFolderContacts);
            var inbox = outlook.Session.GetDefaultFolder(OlDefaultFolders.olFolderInbox);
            var calendar = outlook.Session.GetDefaultFolder(OlDefaultFolders.olFolderCalendar);
            while (calls.Count >= 2 && (calls[0] == "--contacts" || calls[0] == "--inbox" || calls[0] == "--calendar"))
            {
                StoreFile.Load(calls[0] == "--contacts" ? contacts : calls[0] == "--inbox" ? inbox : calendar, calls[1]);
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

            var xml = XDocument.Parse(ribbon.GetCustomUI("Microsoft.Outlook.Explorer"));
            for (var i = 0; i < calls.Count; i++)
            {
                var method = calls[i];
                if (method == "@select")
                {
                    // [contacts:|calendar:]<n>: the n-th item of the inbox or of the named folder.
                    var place = calls[++i].Split(':');
                    var folder = place.Length == 1 ? inbox : place[0] == "contacts" ? contacts : calendar;
                    OutlookItem item = folder.Items[int.Parse(place.Last())];
                    outlook.ActiveExplorer().Select(item);
                    if (item is MailItem mail) Console.WriteLine("Selected: '{0}' from {1}", mail.Subject, mail.SenderEmailAddress);
                    else Console.WriteLine("Selected: '{0}' ({1})", item is ContactItem contact ? contact.FullName : item.Subject, item.MessageClass);
                    continue;
                }
                if (method == "@attachment")
                {
                    // The user clicks the n-th attachment of the selected mail in the reading pane.
                    Attachment attachment = outlook.ActiveExplorer().Selection[1].Attachments[int.Parse(calls[++i])];
                    outlook.ActiveExplorer().SelectAttachments(attachment);
                    Console.WriteLine("Selected attachment: {0}", attachment.FileName);
                    continue;
                }
                if (method == "@press")
                {
                    Press(ribbon, xml, calls[++i]);
                    Settle(context, filing);
                    PrintPane(context, crm, panes.First());
                    continue;
                }
                // As the CRM's macro: IsBusy is read, Drop gets the client, CancelSynchronization nothing.
                if (method == "IsBusy")
                {
                    try { Console.WriteLine("IsBusy: {0}", ((dynamic)automation).IsBusy); }
                    catch (System.Runtime.InteropServices.COMException e) { Console.WriteLine("IsBusy: {0}", e.Message); }
                    continue;
                }
                object argument = method == "Drop" ? crm : (object)true;
                if (method == "SynchronizeContact" || method == "SynchronizeAppointment")
                {
                    // <table>:<record OID>: the user stands on that record of the table.
                    var target = calls[++i].Split(':');
                    var table = crm.Database.Tables[target[0]];
                    if (target.Length > 1) table.FindOid(target[1]);
                    argument = table;
                }
                try
                {
                    var info = automation.GetType().GetMethod(method);
                    if (!(info.Invoke(automation, info.GetParameters().Length == 0 ? null : new[] { argument }) is Task call))
                    {
                        Console.WriteLine("{0}: done; connectionstate: {1}", method, ribbon.GetType().GetMethod("GetLabel").Invoke(ribbon, new object[] { new Control("connectionstate") }));
                        continue;
                    }
                    while (!call.IsCompleted) Pump();
                    call.Wait();
                    // The call returns once the sync has started; the CRM's macro waits while the
                    // add-in reports it busy.
                    var until = DateTime.Now.AddSeconds(60);
                    while (((dynamic)automation).IsBusy && DateTime.Now < until) Pump();
                    Console.WriteLine("{0}: done", method);
                }
                catch (System.Exception e) when (e is AggregateException || e is TargetInvocationException || e is System.Runtime.InteropServices.COMException)
                {
                    Console.WriteLine("{0}: {1}", method, (e.InnerException ?? e).Message);
                }
            }
            foreach (var pane in panes) Console.WriteLine("Task pane '{0}' shows: {1}", pane.Title, pane.Control.Controls.Cast<System.Windows.Forms.Control>().FirstOrDefault()?.GetType().Name);

            Console.WriteLine("Contacts folder {0}:", contacts.Name);
            foreach (ContactItem contact in contacts.Items)
                Console.WriteLine("  {0} ({1}) orgID={2}", contact.FullName, contact.CompanyName, contact.UserProperties.Find("orgID")?.Value);
            Console.WriteLine("Calendar:");
            foreach (AppointmentItem appointment in calendar.Items)
                Console.WriteLine("  {0} {1:yyyy-MM-dd HH:mm} ({2}) orgID={3}", appointment.Subject, appointment.Start, appointment.Location, appointment.UserProperties.Find("orgID")?.Value);
            Console.WriteLine("Inbox:");
            foreach (OutlookItem item in inbox.Items) Console.WriteLine("  {0} ({1})", item.Subject, item.MessageClass);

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

        /// <summary>
        /// A click on the ribbon's control: Office calls its onAction callback, a toggle button's
        /// with its new state; a disabled control can't be clicked.
        /// </summary>
        private static void Press(IRibbonExtensibility ribbon, XDocument xml, string id)
        {
            // <toggle id>:on|off: the user turns the option on or off (a press only if it isn't so).
            var wanted = id.Contains(":") ? id.Substring(id.IndexOf(':') + 1) : null;
            id = id.Split(':')[0];
            var element = xml.Descendants().Single(e => (string)e.Attribute("id") == id);
            var control = new Control(id);
            var enabled = (string)element.Attribute("getEnabled");
            if (enabled != null && !(bool)ribbon.GetType().GetMethod(enabled).Invoke(ribbon, new object[] { control }))
            {
                Console.WriteLine("Pressed {0}: the button is disabled", id);
                return;
            }
            var action = ribbon.GetType().GetMethod((string)element.Attribute("onAction"));
            if (element.Name.LocalName == "toggleButton")
            {
                var pressed = !(bool)ribbon.GetType().GetMethod((string)element.Attribute("getPressed")).Invoke(ribbon, new object[] { control });
                if (wanted != null && pressed != (wanted == "on"))
                {
                    Console.WriteLine("{0} is {1}", id, wanted);
                    return;
                }
                action.Invoke(ribbon, new object[] { control, pressed });
                Console.WriteLine("Pressed {0}: {1}", id, pressed ? "on" : "off");
            }
            else
            {
                action.Invoke(ribbon, new object[] { control });
                Console.WriteLine("Pressed {0}", id);
            }
        }

        /// <summary>
        /// Outlook runs its message loop while the add-in works. WPF shows each new step of the filing
        /// context in the pane; a filing step's template loads and its view hands the storyboard to the
        /// context (FilingView.DockPanel_Loaded), which starts a direct filing: the host does that
        /// for the step that WPF would show. It waits until no filing runs and the search is done.
        /// </summary>
        private static void Settle(object context, object pane)
        {
            if (context == null) return;
            var view = pane.GetType().GetField("_filingView", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(pane);
            var loaded = new HashSet<object>();
            var until = DateTime.Now.AddSeconds(30);
            var quiet = DateTime.Now.AddSeconds(1);
            while (DateTime.Now < until)
            {
                Pump();
                var steps = ((System.Collections.IEnumerable)Get(context, "Steps")).Cast<object>().ToList();
                foreach (var step in steps.Where(s => s.GetType().Name == "FilingFinalizer" && loaded.Add(s)))
                {
                    var panel = Activator.CreateInstance(Type.GetType("System.Windows.Controls.DockPanel, PresentationFramework"));
                    var resources = (System.Collections.IDictionary)Get(panel, "Resources");
                    resources["ControlSwapStoryboard"] = Activator.CreateInstance(Type.GetType("System.Windows.Media.Animation.Storyboard, PresentationFramework"));
                    view.GetType().GetMethod("DockPanel_Loaded", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(view, new[] { panel, null });
                    quiet = DateTime.Now.AddSeconds(1);
                }
                // The step reports its end before each item's own write is done (an item still Pending or Running).
                var filing = steps.Any(s => s.GetType().Name == "FilingFinalizer" && (!(bool)Get(s, "CanArchive") && !(bool)Get(s, "IsCompleted")
                    || ((System.Collections.IEnumerable)Get(s, "Observers")).Cast<object>().Any(o => Convert.ToInt32(Get(o, "State")) <= 1)));
                if (filing || Get(context, "ActivityState").ToString() == "PreSearch") quiet = DateTime.Now.AddSeconds(1);
                else if (DateTime.Now > quiet) break;
            }
        }

        /// <summary>What the pane shows (whether it is shown): the state, the search values and matches, the filing steps with their items, the errors.</summary>
        private static void PrintPane(object context, braraVio.Interop.Data.Application crm, CustomTaskPane pane)
        {
            if (crm.ActiveTable != null) Console.WriteLine("  CRM client shows: {0} {1}", crm.ActiveTable.Name, crm.ActiveTable.RecordOid);
            if (context == null) return;
            Console.WriteLine("  Pane: {0}, mode {1}{2}", Get(context, "ActivityState"), Get(context, "Mode"), pane.Visible ? "" : " (hidden)");
            var values = ((System.Collections.IEnumerable)Get(context, "CurrentSearchValues")).Cast<object>().ToList();
            if (values.Count > 0) Console.WriteLine("  Searched for: {0}", string.Join(", ", values));
            foreach (var match in (System.Collections.IEnumerable)Get(context, "CurrentSearchResults"))
                Console.WriteLine("  Match: {0} {1} ({2} {3})", Get(match, "ItemName"), Get(match, "ItemExpression"), Get(match, "TableName"), Get(match, "RecordOid"));
            foreach (var step in (System.Collections.IEnumerable)Get(context, "Steps"))
            {
                if (step.GetType().Name != "FilingFinalizer") { Console.WriteLine("  Step: {0}", step.GetType().Name); continue; }
                var master = Get(step, "MasterRecord");
                Console.WriteLine("  Filing into {0} {1} ({2} {3}): {4}", Get(master, "ItemName"), Get(master, "ItemExpression"), Get(master, "TableName"), Get(master, "RecordOid"), Get(step, "StateDescription"));
                foreach (var observer in (System.Collections.IEnumerable)Get(step, "Observers"))
                    Console.WriteLine("    {0}: {1} {2} {3} {4}", Get(observer, "Text"), Get(observer, "State"), Get(observer, "DestinationTable"), Get(observer, "RecordOid"),
                        string.Join("; ", ((System.Collections.IEnumerable)Get(observer, "Errors")).Cast<object>().Select(e => Get(e, "Message"))));
            }
            foreach (var error in (System.Collections.IEnumerable)Get(context, "Errors"))
                Console.WriteLine("  Error: {0}", Get(Get(error, "Exception"), "Message"));
        }

        private static object Get(object target, string property)
            => target?.GetType().GetProperty(property, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance)?.GetValue(target);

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

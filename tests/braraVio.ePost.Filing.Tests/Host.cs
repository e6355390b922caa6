using System;
using System.ComponentModel.Composition;
using System.ComponentModel.Composition.Hosting;
using System.IO;
using braraVio.ePost.Contracts;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Connector;
using Microsoft.Practices.ServiceLocation;
using Prism.Mef;
using Ol = Microsoft.Office.Interop.Outlook;

namespace braraVio.ePost.Filing.Tests
{
    /// <summary>
    /// The filing engine as its host composes it (the add-in's ServiceComposer: the filing
    /// assembly's MEF parts, the service locator over them) with what the host hands in: the CRM
    /// client's sessions, its UI thread (here the calling thread) and Outlook's selection (the
    /// add-in's OutlookSelectionSource). The parts are listed: Mono cannot load the assembly's WPF
    /// converters and views, which an assembly catalog reflects over.
    /// </summary>
    internal sealed class Host : IDisposable
    {
        public Host()
        {
            DatabaseFile = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".odb");
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "filing.xml"), DatabaseFile);
            Client = new braraVio.Interop.Data.ApplicationClass();
            Client.OpenDatabase(DatabaseFile, "ADMIN", "secret");

            Outlook = new Ol.Application();
            var inbox = Outlook.Session.GetDefaultFolder(Ol.OlDefaultFolders.olFolderInbox);
            Ol.StoreFile.Load(inbox, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "inbox.xml"));
            Selection = new OutlookSelectionSource();
            Selection.SetOutlookApplication(Outlook);

            Container = new CompositionContainer(new TypeCatalog(typeof(FilingService), typeof(StructuredTableProvider), typeof(Contexts.FilingContext),
                typeof(Contexts.ContextFactory), typeof(Contexts.ActiveLayoutSelectionProvider), typeof(SearchMemory), typeof(Commands.ConnectionCommand)));
            var batch = new CompositionBatch();
            batch.AddExportedValue<ISessionProvider>(new ClientSessions(Client));
            batch.AddExportedValue<IDispatcherService>(new CallingThread());
            batch.AddExportedValue<IElementSelectionSource>(Selection);
            Container.Compose(batch);
            ServiceLocator.SetLocatorProvider(() => new MefServiceLocatorAdapter(Container));
        }

        public string DatabaseFile { get; }
        public braraVio.Interop.Data.ApplicationClass Client { get; }
        public Ol.Application Outlook { get; }
        public OutlookSelectionSource Selection { get; }
        public CompositionContainer Container { get; }

        public void Dispose()
        {
            Container.Dispose();
            File.Delete(DatabaseFile);
        }

        private sealed class ClientSessions : ISessionProvider
        {
            private readonly braraVio.Interop.Data.Application _client;
            public ClientSessions(braraVio.Interop.Data.Application client) { _client = client; }
            public event EventHandler TableChanged;
            public braraVio.Interop.Data.Application Application => _client;
            public Database Session => _client.Database;
            public Database BackgroundSession => _client.Database;
        }

        private sealed class CallingThread : IDispatcherService
        {
            public bool IsInvokeRequired => false;
            public void InvokeAsync(Action action) => action();
            public void AssertDispatcherThread() { }
        }
    }
}

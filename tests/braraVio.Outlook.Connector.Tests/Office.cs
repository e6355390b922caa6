using System;
using System.Threading;
using System.Windows.Forms;
using braraVio.Outlook.Synchronisation.API.Interfaces.AddIn.Automation;
using Microsoft.Office.Core;
using Microsoft.Office.Tools;
using Ol = Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook.Connector.Tests
{
    /// <summary>
    /// Outlook with the add-in, as Office loads it: on Outlook's UI thread, which runs a message
    /// loop (the add-in's awaits come back on it), the add-in is created with the runtime's factory
    /// and Outlook's application, started, and asked for its ribbon and its automation object. The
    /// add-in keeps its services for the process, so one Outlook serves the tests (a class fixture);
    /// at the end Outlook quits, which shuts the add-in down, and its display goes.
    /// </summary>
    public sealed class Office : IDisposable
    {
        private readonly braraVio.Tests.Shared.Display _display = new braraVio.Tests.Shared.Display();
        private readonly Thread _thread;
        private readonly System.Collections.Concurrent.BlockingCollection<Action> _calls = new System.Collections.Concurrent.BlockingCollection<Action>();

        public Office()
        {
            _thread = new Thread(() =>
            {
                // Mono's WinForms posts every synchronization context's work to the thread that
                // first used one: this one, which installs none of its own (the add-in does).
                WindowsFormsSynchronizationContext.AutoInstall = false;
                // The message loop (of Outlook's hidden main window) takes the calls between its messages.
                var window = new Form { ShowInTaskbar = false, Opacity = 0 };
                window.Load += (sender, e) =>
                {
                    var timer = new System.Windows.Forms.Timer { Interval = 10 };
                    timer.Tick += (s, a) => { while (_calls.TryTake(out var call)) call(); };
                    timer.Start();
                };
                Application.Run(window);
            }) { IsBackground = true };
            _thread.SetApartmentState(ApartmentState.STA);
            _thread.Start();

            Run(() =>
            {
                Outlook = new Ol.Application();
                AddIn = new ThisAddIn(new Microsoft.Office.Tools.Outlook.Factory(), new HostItems(Outlook));
                IOfficeAddIn office = AddIn;
                office.Initialize();
                office.InitializeDataBindings();
                office.FinishInitialization();
                Ribbon = office.CreateRibbonExtensibilityObject();
                Automation = (IComApplication)office.RequestComAddInAutomationService();
            });
        }

        public Ol.Application Outlook { get; private set; }
        public ThisAddIn AddIn { get; private set; }
        public IRibbonExtensibility Ribbon { get; private set; }
        public IComApplication Automation { get; private set; }

        /// <summary>Runs the call on Outlook's UI thread, as Outlook and the CRM's macros call the add-in.</summary>
        public T Run<T>(Func<T> call)
        {
            var done = new System.Threading.Tasks.TaskCompletionSource<T>();
            _calls.Add(() =>
            {
                try { done.SetResult(call()); }
                catch (Exception e) { done.SetException(e); }
            });
            return done.Task.GetAwaiter().GetResult();
        }

        public void Run(Action call) => Run(() => { call(); return true; });

        public void Dispose()
        {
            Run(() =>
            {
                Outlook.Quit();
                ((IOfficeAddIn)AddIn).OnShutdown();
                Application.ExitThread();
            });
            _thread.Join();
            _display.Dispose();
        }

        private sealed class HostItems : IServiceProvider
        {
            private readonly Ol.Application _outlook;
            public HostItems(Ol.Application outlook) { _outlook = outlook; }
            public object GetService(Type serviceType) => serviceType == typeof(Ol.Application) ? _outlook : null;
        }
    }
}

using System;
using System.ComponentModel.Composition;
using System.Threading;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing;
using System.Windows.Threading;

namespace braraVio.Outlook.Connector
{
    [Export(typeof(IDispatcherService))]
    internal sealed class DispatcherService : IDispatcherService
    {
        public DispatcherService()
        {
            StartupThread = System.Threading.Thread.CurrentThread;
        }

        #region Imported Properties

        [Import]
        private ArchivingControl ArchivingControl { get; set; } // This is the UI element we use to access the dispatcher.
        #endregion

        #region Properties

        // Stores the thread in which this class instance was created
        private Thread StartupThread { get; set; }

        #endregion

        public void InvokeAsync(System.Action action, DispatcherPriority priority)
        {
            this.ArchivingControl.BeginInvoke(action);
        }

        public bool IsInvokeRequired
        {
            get { return this.ArchivingControl.InvokeRequired; }
        }

        public void AssertDispatcherThread()
        {
            if (this.StartupThread != System.Threading.Thread.CurrentThread)
            {
                throw new InvalidOperationException("Call must be invoked on the Dispatcher thread");
            }
        }

        public void AssertBackgroundThread()
        {
            if (this.StartupThread == System.Threading.Thread.CurrentThread)
            {
                throw new InvalidOperationException("Call must not be invoked on the Dispatcher thread");
            }
        }

        public void InvokeAsync(System.Action action)
        {
            InvokeAsync(action, DispatcherPriority.Normal);
        }

        public void Invoke(System.Action action)
        {
            Invoke(action, DispatcherPriority.Normal);
        }

        public void Invoke(System.Action action, DispatcherPriority priority)
        {
            this.ArchivingControl.Invoke(action);
        }
    }
}

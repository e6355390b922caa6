/*
 * Runs actions through the archiving control obtained from the instance factory and checks whether
 * the current thread is the one that constructed the service.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.UI;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Controls;
using braraVio.Outlook.Synchronisation.Models.DTO.Results;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using System;
using System.Threading;
using System.Windows.Threading;

namespace braraVio.Outlook.Synchronisation.Services.UI
{
    internal sealed class DispatcherService : IDispatcherService
    {
        private readonly Thread _startupThread;
        private readonly IInstanceFactory _factory;

        public DispatcherService(IInstanceFactory factory)
        {
            _factory = factory;
            // The constructing thread is treated as the dispatcher thread; with singleton
            // registration, this is the thread that first resolves the service.
            _startupThread = Thread.CurrentThread;
        }

        /// <summary>
        /// Resolved through the factory on every access, so each property read or invoke asks the
        /// factory again.
        /// </summary>
        public IArchivingControl<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> ArchivingControl => _factory.Create<IArchivingControl<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs>>();
        public bool IsInvokeRequired => ArchivingControl.InvokeRequired;

        public void InvokeAsync(Action action, DispatcherPriority priority)
        {
            // BeginInvoke queues the action and returns at once; when the factory yields null,
            // nothing runs.
            ArchivingControl?.BeginInvoke(action);
        }

        public void AssertDispatcherThread()
        {
            if (_startupThread != Thread.CurrentThread)
            {
                throw new InvalidOperationException("Call must be invoked on the Dispatcher thread");
            }
        }

        public void AssertBackgroundThread()
        {
            // The mirror of the dispatcher check: work expected off the startup thread fails
            // immediately when it runs on the thread that built the service.
            if (_startupThread == Thread.CurrentThread)
            {
                throw new InvalidOperationException("Call must not be invoked on the Dispatcher thread");
            }
        }

        public void InvokeAsync(Action action)
        {
            InvokeAsync(action, DispatcherPriority.Normal);
        }
        public void Invoke(Action action)
        {
            Invoke(action, DispatcherPriority.Normal);
        }
        public void Invoke(Action action, DispatcherPriority priority)
        {
            // A null control again means the action is never run.
            ArchivingControl?.Invoke(action, new object[] { priority });
        }
    }
}

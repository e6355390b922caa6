/*
 * Abstracts a WPF dispatcher. Callers check IsInvokeRequired, then marshal work synchronously with
 * Invoke or queue it with InvokeAsync, optionally at a DispatcherPriority, and can assert which
 * kind of thread they run on.
 */
using System.Windows.Threading;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Services.UI
{
    public interface IDispatcherService
    {
        // Infos:---------------------

        bool IsInvokeRequired { get; }

        // Invoke:---------------------

        void Invoke(System.Action action);
        void Invoke(System.Action action, DispatcherPriority priority);

        // InvokeAsync:----------------

        void InvokeAsync(System.Action action);
        void InvokeAsync(System.Action action, DispatcherPriority priority);

        // Assertions:----------------

        void AssertDispatcherThread();
        void AssertBackgroundThread();       
    }
}

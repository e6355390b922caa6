using System;
using System.Threading;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Services.Queues
{
    /// <summary>
    /// Runs queued jobs on a fixed number of workers.
    /// </summary>
    public interface IOrgProducerConsumerQueue : IDisposable
    {
        void Init(int workerCount);
        Task EnqueueTask(Action action);
        Task EnqueueTask(Action action, CancellationToken? cancelToken);
        Task<T> EnqueueTask<T>(Func<T> func);
        Task<T> EnqueueTask<T>(Func<T> func, CancellationToken? cancelToken);
    }
}

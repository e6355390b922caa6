/*
 * Runs queued delegates on a set number of worker tasks that pull from one shared blocking
 * collection, giving each caller a task that ends with the delegate's result, exception or
 * cancellation. Init must be called to start the workers, and items added before that wait in the
 * collection. Dispose stops new additions, and the workers finish the remaining items before their
 * loops end.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Queues;
using System;
using System.Collections.Concurrent;
using System.Threading;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.Services.Queues
{
    internal sealed class ProducerConsumerQueue : IOrgProducerConsumerQueue, IDisposable
    {
        private readonly BlockingCollection<IWorkItem> _taskQ = new BlockingCollection<IWorkItem>();

        public ProducerConsumerQueue() : base()
        {

        }
        public void Init(int workerCount)
        {
            for (int i = 0; i < workerCount; i++)
            {
                // Each call adds one worker that blocks on the collection; calling Init twice adds
                // more workers rather than replacing the existing ones.
                _ = Task.Run(() => Consume());
            }
        }

        public Task EnqueueTask(Action action)
        {
            return EnqueueTask(action, null);
        }

        public Task EnqueueTask(Action action, CancellationToken? cancelToken)
        {
            var tcs = new TaskCompletionSource<object>();
            // The action is wrapped as a function returning null so it can share the generic
            // work-item path, using a TaskCompletionSource of object.
            _taskQ.Add(new WorkItem<object>(tcs,
                () => { action(); return null; },
                cancelToken));
            return tcs.Task;
        }

        public Task<T> EnqueueTask<T>(Func<T> func)
        {
            return EnqueueTask(func, null);
        }

        public Task<T> EnqueueTask<T>(Func<T> func, CancellationToken? cancelToken)
        {
            var tcs = new TaskCompletionSource<T>();
            _taskQ.Add(new WorkItem<T>(tcs, func, cancelToken));
            return tcs.Task;
        }

        public void Dispose()
        {
            // After this, adding throws InvalidOperationException under BlockingCollection rules,
            // while consumers keep draining queued items and then exit.
            _taskQ.CompleteAdding();
        }

        private void Consume()
        {
            foreach (var workItem in _taskQ.GetConsumingEnumerable())
            {
                // The token is checked only before execution; a cancellation during the delegate
                // counts only if the delegate throws OperationCanceledException.
                if (workItem.CancellationToken?.IsCancellationRequested == true)
                {
                    workItem.SetCanceled();
                    continue;
                }
                try
                {
                    var result = workItem.Execute();
                    workItem.SetResult(result);
                }

                catch (OperationCanceledException ex)
                {
                    // The task is marked canceled only when the exception carries the item's own
                    // token; an item queued without a token, or one hit by a different token,
                    // faults instead.
                    if (ex.CancellationToken == workItem.CancellationToken)
                    {
                        workItem.SetCanceled();
                    }
                    else
                    {
                        workItem.SetException(ex);
                    }
                }
                catch (Exception ex)
                {
                    workItem.SetException(ex);
                }
            }
        }

        private interface IWorkItem
        {
            CancellationToken? CancellationToken { get; }
            Type ResultType { get; }
            object Execute();
            void SetCanceled();
            void SetResult(object result);
            void SetException(Exception ex);
        }

        private sealed class WorkItem<T> : IWorkItem
        {
            private readonly TaskCompletionSource<T> _taskSource;
            private readonly Func<T> _func;
            private readonly CancellationToken? _cancelToken;
            private readonly Type _resultType;

            public WorkItem(TaskCompletionSource<T> taskSource, Func<T> func, CancellationToken? cancelToken = null)
            {
                _taskSource = taskSource;
                _func = func;
                _cancelToken = cancelToken;
                _resultType = typeof(T);
            }

            public void SetCanceled() { _taskSource.SetCanceled(); }
            /// <summary>
            /// The cast holds because the value comes from the same item's Execute, typed as T, or
            /// null for the action wrapper.
            /// </summary>
            public void SetResult(object result) { _taskSource.SetResult((T)result); }
            public void SetException(Exception ex) { _taskSource.SetException(ex); }

            public CancellationToken? CancellationToken => _cancelToken;
            public Type ResultType => _resultType;
            public object Execute() { return _func(); }
        }
    }
}

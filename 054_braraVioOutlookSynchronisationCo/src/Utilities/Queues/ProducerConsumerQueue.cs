namespace braraVio.Outlook.Synchronisation.Common.Utilities.Queues
{
    using System;
    using System.Collections.Concurrent;
    using System.Reflection;
    using System.Threading;
    using System.Threading.Tasks;

    using log4net;

    /// <summary>
    /// Runs queued work on a fixed number of background workers; each enqueue returns a task that
    /// completes with the work's outcome.
    /// </summary>
    public sealed class ProducerConsumerQueue : IDisposable
    {
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private readonly BlockingCollection<IWorkItem> _taskQ = new BlockingCollection<IWorkItem>();

        /// <summary>
        /// Zero workers means nothing ever runs and returned tasks never complete.
        /// </summary>
        public ProducerConsumerQueue(int workerCount)
        {
            for (var i = 0; i < workerCount; i++)
            {
                Task.Run(() => Consume());
            }
        }

        public Task EnqueueTask(Action action)
        {
            return EnqueueTask(action, null);
        }

        /// <summary>
        /// A null token means the item can only be cancelled by throwing from inside the action.
        /// </summary>
        public Task EnqueueTask(Action action, CancellationToken? cancelToken)
        {
            var taskSource = new TaskCompletionSource<object>();
            // The action is wrapped as a function returning null so one work item type serves both
            // overloads.
            _taskQ.Add(new WorkItem<object>(taskSource, () => { action(); return null; }, cancelToken));
            return taskSource.Task;
        }

        public Task<T> EnqueueTask<T>(Func<T> func)
        {
            return EnqueueTask(func, null);
        }

        public Task<T> EnqueueTask<T>(Func<T> func, CancellationToken? cancelToken)
        {
            var taskSource = new TaskCompletionSource<T>();
            _taskQ.Add(new WorkItem<T>(taskSource, func, cancelToken));
            return taskSource.Task;
        }

        public void Dispose()
        {
            // Stops new additions; workers finish the items already queued and then exit. Adding
            // after this throws.
            _taskQ.CompleteAdding();
        }

        private void Consume()
        {
            // Blocks until an item arrives and ends only after CompleteAdding once the queue is
            // empty.
            foreach (var workItem in _taskQ.GetConsumingEnumerable())
            {
                // A token cancelled while the item waited skips execution and cancels the returned
                // task.
                if (workItem.CancellationToken.HasValue == true && workItem.CancellationToken.Value.IsCancellationRequested == true)
                {
                    // was cancelled before it could be executed...
                    workItem.SetCanceled();
                    continue;
                }

                // Every failure is caught so one bad item never stops this worker.
                try
                {
                    var result = workItem.Execute();
                    workItem.SetResult(result);
                }
                catch (OperationCanceledException oce)
                {
                    // Only an exception carrying the item's own token counts as cancellation; any
                    // other token faults the task.
                    if (oce.CancellationToken == workItem.CancellationToken)
                    {
                        Log.Debug("ProducerConsumerQueue set cancel");
                        // if this was our token, set cancell
                        workItem.SetCanceled();
                    }
                    else
                    {
                        Log.Error("ProducerConsumerQueue set exception", oce);
                        // otherwise, it may be a child token (or a token from another thread)
                        workItem.SetException(oce);
                    }
                }
                catch (Exception ex)
                {
                    Log.Error("ProducerConsumerQueue set exception", ex);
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

            public WorkItem(
                TaskCompletionSource<T> taskSource,
                Func<T> func,
                CancellationToken? cancelToken = null)
            {
                _taskSource = taskSource;
                _func = func;
                _cancelToken = cancelToken;
                _resultType = typeof(T);
            }

            public void SetCanceled()
            {
                _taskSource.SetCanceled();
            }

            public void SetResult(object result)
            {
                // Safe cast because the value came from this item's own function of type T.
                _taskSource.SetResult((T)result);
            }

            public void SetException(Exception ex)
            {
                _taskSource.SetException(ex);
            }

            public CancellationToken? CancellationToken
            {
                get { return _cancelToken; }
            }

            public Type ResultType
            {
                get { return _resultType; }
            }

            public object Execute()
            {
                return _func();
            }
        }

    }
}

/*
 * Runs queued delegates on a fixed number of background consumer tasks and hands each caller a
 * Task that finishes with the delegate's result, exception or cancellation. EnqueueTask wraps the
 * delegate and a TaskCompletionSource in a work item and adds it to the shared BlockingCollection.
 * Every consumer loop takes items from that one collection, so items run concurrently and finish
 * in no fixed order. Dispose only completes adding: consumers drain the items already queued and
 * then leave their loops, and any later Add throws InvalidOperationException.
 */
using System;
using System.Collections.Concurrent;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using log4net;

namespace braraVio.ePost.Filing
{
	sealed class ProducerConsumerQueue : IDisposable
	{
		private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
		readonly BlockingCollection<IWorkItem> _taskQ = new BlockingCollection<IWorkItem>();

		/// <summary>
		/// One long-running loop is started per worker. With workerCount zero or less, nothing
		/// consumes the queue and the returned tasks never complete.
		/// </summary>
		public ProducerConsumerQueue(int workerCount)
		{
			// Create and start a separate Task for each consumer:
			for (int i = 0; i < workerCount; i++)
				Task.Run(() => Consume());
		}

		public void Dispose() { _taskQ.CompleteAdding(); }

		public Task EnqueueTask(Action action) { return EnqueueTask(action, default(CancellationToken?)); }

		public Task EnqueueTask(Action action, CancellationToken? cancelToken)
		{
			// The untyped overload uses an object completion source and a wrapper that returns
			// null, so its Task carries no value.
			var tcs = new TaskCompletionSource<Object>();
			_taskQ.Add(new WorkItem<Object>(tcs,
			() => {
				action();
				return null;
			}, cancelToken));
			return tcs.Task;
		}

		public Task<T> EnqueueTask<T>(Func<T> func) { return EnqueueTask(func, default(CancellationToken?)); }

		public Task<T> EnqueueTask<T>(Func<T> func, CancellationToken? cancelToken)
		{
			var tcs = new TaskCompletionSource<T>();
			_taskQ.Add(new WorkItem<T>(tcs, func, cancelToken));
			return tcs.Task;
		}

		void Consume()
		{
			foreach (var workItem in _taskQ.GetConsumingEnumerable())
			{
				// An item whose token was cancelled before it was dequeued is marked cancelled and
				// never executed.
				if (workItem.CancellationToken?.IsCancellationRequested == true)
				{
					workItem.SetCanceled();
				}
				else
				{
					try
					{
						var result = workItem.Execute();
						workItem.SetResult(result);
					}
					catch (OperationCanceledException oce)
					{
						// Only a cancellation raised with the item's own token marks the task
						// cancelled; one from any other token is stored as a fault. An item
						// enqueued without a token never matches, so for it every
						// OperationCanceledException becomes a fault.
						if (oce.CancellationToken == workItem.CancellationToken)
						{
							Log.Debug("ProducerConsumerQueue set cancel");
							workItem.SetCanceled();
						}
						else
						{
							Log.Error("ProducerConsumerQueue set exception", oce);
							workItem.SetException(oce);
						}
					}
					catch (Exception exc)
					{
						Log.Error("ProducerConsumerQueue set exception", exc);
						workItem.SetException(exc);
					}
				}
			}
		}

		/// <summary>
		/// Lets one collection hold work items of differing result types. The consumer sees results
		/// only as object.
		/// </summary>
		interface IWorkItem
		{
			void SetCanceled();
			void SetResult(Object result);
			void SetException(Exception ex);
			CancellationToken? CancellationToken { get; }
			Type ResultType { get; }
			Object Execute();
		}

		sealed class WorkItem<T> : IWorkItem
		{
			readonly TaskCompletionSource<T> _taskSource;
			readonly Func<T> _func;
			readonly CancellationToken? _cancelToken;

			public WorkItem(TaskCompletionSource<T> taskSource, Func<T> func, CancellationToken? cancelToken = default(CancellationToken?))
			{
				_taskSource = taskSource;
				_func = func;
				_cancelToken = cancelToken;
				_resultType = typeof(T);
			}

			public void SetCanceled() { _taskSource.SetCanceled(); }

			/// <summary>
			/// The object passed in is this item's own Execute result, so the cast restores the
			/// Func&lt;T&gt; value.
			/// </summary>
			public void SetResult(Object result) { _taskSource.SetResult((T)result); }

			public void SetException(Exception ex) { _taskSource.SetException(ex); }

			public CancellationToken? CancellationToken { get { return _cancelToken; } }

			public Object Execute() { return _func(); }

			public Type ResultType { get { return _resultType; } }

			readonly Type _resultType;
		}
	}
}

/*
 * Extension helpers: an in-place name sort for column collections that raises a single change
 * notification, and two ways to bound how long a task is awaited.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using braraVio.Search.Application.Model;

namespace braraVio.Search.Application
{
    // https://codereview.stackexchange.com/questions/25435/timeout-a-task-after-a-period-of-time
    public static class Extensions
    {
        public static void SortByName(this SmartCollection<ColumnModel> collection)
        {
            var sortedItems = collection.OrderBy(x => x.Name).ToList();
            // Each Move would otherwise raise its own event, so the whole reorder is announced
            // once afterwards. After step i, positions 0 to i already hold the first i+1 sorted
            // items.
            collection.SuppressCollectionChanged = true;
            var count = sortedItems.Count();
            for (var index = 0; index < count; index++)
            {
                collection.Move(collection.IndexOf(sortedItems[index]), index);
            }
            
            collection.SuppressCollectionChanged = false;
            collection.NotifyCollectionChanged();
        }
        
        public static Task<TResult> WithTimeout<TResult>(this Task<TResult> task, TimeSpan timeout)
        {
            // On timeout the returned task completes with default(TResult), such as null or 0,
            // instead of failing. The original task is not cancelled.
            var taskCancel = Task.Delay(timeout).ContinueWith(_ => default(TResult),
                    TaskContinuationOptions.ExecuteSynchronously);

            return Task.WhenAny(task, taskCancel).Unwrap();
        }
        
        public static async Task<TResult> WithTimeoutAsync<TResult>(
            this Task<TResult> task, TimeSpan timeout)
        {
            // Unlike WithTimeout, losing the race throws TimeoutException, and a faulted task
            // rethrows its own exception through await.
            var result = await Task.WhenAny(task, Task.Delay(timeout));
            if (result == task)
                return await task;

            throw new TimeoutException();
        }
    }
}

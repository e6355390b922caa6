using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;

namespace braraVio.ePost.Contracts
{
    /// <summary>                           
    /// A generic collection that enables adding ranges of items and provides an <see cref="INotifyCollectionChanged"/>
    /// implementation which supports them.
    /// </summary>           
    /// <typeparam name="T">The type of objects contained in the collection</typeparam>       
    public class SmartCollection<T> : ObservableCollection<T>
    {
        /// <summary>
        /// While true, neither CollectionChanged nor Count is raised, and changes made meanwhile
        /// are not replayed when it goes back to false. Call NotifyCollectionChanged afterwards to
        /// resync bound views.
        /// </summary>
        public bool SuppressCollectionChanged { get; set; }

        /// <summary>
        /// Occurs when the collection changes.
        /// </summary>
        protected override void OnCollectionChanged(
            NotifyCollectionChangedEventArgs e)
        {
            if (!SuppressCollectionChanged)
            {
                base.OnCollectionChanged(e);
                // The range methods write to Items directly and bypass the base class's own Count
                // notification; this line supplies it for them.
                OnPropertyChanged(new PropertyChangedEventArgs("Count"));
            }
        }

        /// <summary>
        /// Manually execute a <see cref="SmartCollection{T}.CollectionChanged"/> notification.
        /// </summary>
        public void NotifyCollectionChanged()
        {
            OnCollectionChanged(
                new NotifyCollectionChangedEventArgs(
                    NotifyCollectionChangedAction.Reset));
        }

        /// <summary>
        /// Adds a range of new items at the end of the collection by adding them iteratively.
        /// </summary>
        /// <param name="collection">The items to be added to the collection.</param>
        public void AddRange(IEnumerable<T> collection)
        {
            if (collection == null) throw new ArgumentNullException(nameof(collection));

            // Items are added without per-item events; one Reset follows, even when the input was
            // empty.
            foreach (T i in collection) Items.Add(i);

            OnCollectionChanged(new NotifyCollectionChangedEventArgs(
                NotifyCollectionChangedAction.Reset));
        }
        /// <summary>
        /// Removes a range of items from the collection by removing them iteratively.
        /// </summary>
        /// <param name="collection">The items to be removed from the collection.</param>
        public void RemoveRange(IEnumerable<T> collection)
        {
            if (collection == null) throw new ArgumentNullException(nameof(collection));

            // Removes only the first equal occurrence for each input item; items not present are
            // ignored.
            foreach (T i in collection) Items.Remove(i);
            OnCollectionChanged(new NotifyCollectionChangedEventArgs(
                NotifyCollectionChangedAction.Reset));
        }

        /// <summary>
        /// Replaces all items in the collection with <paramref name="item"/>.
        /// </summary>
        /// <param name="item">The item to be replaced</param>
        public void Replace(T item)
        {
            // For a reference T, Replace(null) leaves one null item, not an empty collection.
            ReplaceRange(new[] { item });
        }

        /// <summary>
        /// Replaces all items in the collection with the range of items provided in <paramref name="collection"/>.
        /// </summary>
        /// <param name="collection">The items to be substituted into the collection.</param>
        public void ReplaceRange(IEnumerable<T> collection)
        {
            if (collection == null) throw new ArgumentNullException(nameof(collection));

            // If enumerating the input throws after the clear, the collection stays partly filled
            // and no notification is raised.
            Items.Clear();
            foreach (T i in collection) Items.Add(i);
            OnCollectionChanged(new NotifyCollectionChangedEventArgs(
                NotifyCollectionChangedAction.Reset));
        }

        /// <summary>
        /// Removes all items, which match a given condition.
        /// </summary>
        /// <param name="condition">The condition to check the collection items against.</param>
        public void RemoveAll(Func<T, bool> condition)
        {
            // Walking backwards keeps the remaining indices valid after RemoveAt. A Reset is
            // raised even when nothing matched.
            for (int i = Items.Count - 1; i >= 0; i--)
            {
                if (condition(Items[i])) Items.RemoveAt(i);
            }
            OnCollectionChanged(new NotifyCollectionChangedEventArgs(
                NotifyCollectionChangedAction.Reset));
        }
    }
}

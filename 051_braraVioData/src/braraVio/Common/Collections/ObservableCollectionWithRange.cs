/*
 * Adds many items with three notifications in all, instead of one set per item, by writing to the
 * inner Items list directly so that InsertItem is skipped.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;

namespace braraVio.Common.Collections
{
    /// <summary>
    /// An <see cref="ObservableCollection{T}"/> that adds a range of items with one Reset notification.
    /// </summary>
    public class ObservableCollectionWithRange<T> : ObservableCollection<T>
    {
        public ObservableCollectionWithRange()
        {
        }

        public ObservableCollectionWithRange(IEnumerable<T> collection)
            : base(collection)
        {
        }

        public void AddRange(IEnumerable<T> items)
        {
            // Throws if a CollectionChanged handler is still running and more than one is
            // attached.
            CheckReentrancy();
            foreach (var item in items)
                Items.Add(item);
            OnPropertyChanged(new PropertyChangedEventArgs(nameof(Count)));
            OnPropertyChanged(new PropertyChangedEventArgs("Item[]"));
            // Reset makes every listener reread the whole list; an empty sequence still raises all
            // three events.
            OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
        }
    }
}

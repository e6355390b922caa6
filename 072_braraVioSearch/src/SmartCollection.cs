/*
 * An observable collection whose bulk methods change the backing list without per-item events and
 * then raise a single Reset, and whose notifications can be switched off entirely. Callers that
 * set SuppressCollectionChanged should clear it and then call NotifyCollectionChanged so that
 * bound views resync.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;

namespace braraVio.Search
{
	[Serializable]
	public class SmartCollection<T> : ObservableCollection<T>
	{
		/// <summary>
		/// While true, every collection event is dropped, including the Count and Item[] changes
		/// below, yet the methods still change the contents.
		/// </summary>
		public bool SuppressCollectionChanged { get; set; }

		protected override void OnCollectionChanged(NotifyCollectionChangedEventArgs e)
		{
			if (SuppressCollectionChanged)
				return;

			// The bulk methods write to Items directly and end with a Reset, so the Count and
			// indexer changes that the base class raises per item are raised here for them.
			if (e.Action == NotifyCollectionChangedAction.Reset)
			{
				OnPropertyChanged(new PropertyChangedEventArgs("Count"));
				OnPropertyChanged(new PropertyChangedEventArgs("Item[]"));
			}
			base.OnCollectionChanged(e);
		}

		public void NotifyCollectionChanged()
		{
			OnCollectionChanged(new System.Collections.Specialized.NotifyCollectionChangedEventArgs(System.Collections.Specialized.NotifyCollectionChangedAction.Reset));
		}

		public void AddRange(IEnumerable<T> collection)
		{
			if (collection == null) throw new ArgumentNullException("collection");

			foreach (T i in collection)
				Items.Add(i);

			OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
		}

		public void RemoveRange(IEnumerable<T> collection)
		{
			if (collection == null) throw new ArgumentNullException("collection");

			// Each call removes only the first equal element, and items not present are skipped; a
			// Reset is raised even if nothing changed.
			foreach (T i in collection)
				this.Items.Remove(i);

			OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
		}

		public void Replace(T item)
		{
			// Leaves the collection holding just this one item.
			ReplaceRange(new T[] { item });
		}

		public void ReplaceRange(IEnumerable<T> collection)
		{
			if (collection == null) throw new ArgumentNullException("collection");

			Items.Clear();

			foreach (T i in collection)
				Items.Add(i);

			OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
		}

		public void RemoveAll(Func<T, bool> condition)
		{
			// Walking from the end means RemoveAt only shifts items that were already checked, so
			// none are skipped.
			for (int i = this.Items.Count - 1; i >= 0; i--)
			{
				if (condition(this.Items[i]))
				{
					this.Items.RemoveAt(i);
				}
			}
			OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
		}


	}
}

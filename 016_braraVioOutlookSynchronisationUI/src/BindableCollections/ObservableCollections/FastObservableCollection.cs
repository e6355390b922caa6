/*
 * An ObservableCollection that can take many items at once and report them as a single change.
 * AddRange sets a flag that the OnCollectionChanged override checks, so per-item CollectionChanged
 * events are dropped until one Reset is raised at the end.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.BindableCollections.ObservableCollections;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.BindableCollections.ObservableCollections
{
    internal class FastObservableCollection<T> : ObservableCollection<T>, IFastObservableCollection<T>
    {
        public event EventHandler CollectionChangedExternally;
        #region Fields

        private bool _suppressNotification;
        #endregion

        #region Methods

        public void AddRange(IEnumerable<T> items)
        {
            _suppressNotification = true;

            foreach (var item in items)
            {
                Add(item);
            }

            // The flag must be cleared before Reset is raised, or the override would swallow the
            // Reset too. An empty sequence still produces both Reset and
            // CollectionChangedExternally.
            _suppressNotification = false;
            OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
            CollectionChangedExternally?.Invoke(this, EventArgs.Empty);
            }
        #endregion

        #region Protected Methods

        protected override void OnCollectionChanged(NotifyCollectionChangedEventArgs e)
        {
            if (!_suppressNotification)
            {
                base.OnCollectionChanged(e);
            }
            
        }
        #endregion
    }
}

using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.BindableCollections.ObservableCollections
{
    /// <summary>
    /// Represents a fast observable and bindable collection.    
    /// </summary>
    /// <typeparam name="T">Type of contained items.</typeparam>
    public interface IFastObservableCollection<T> : IList<T>, INotifyCollectionChanged, INotifyPropertyChanged
    {
        // Events:---------------

        event EventHandler CollectionChangedExternally;

        // Methods:--------------

        void AddRange(IEnumerable<T> items);
    }
}

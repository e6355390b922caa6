/*
 * Carries the document view models of a preview change to handlers.
 */
using System;
using System.Collections.ObjectModel;

namespace braraVio.Preview
{
	[Serializable]
    public class PreviewChangedEventArgs : EventArgs
    {
        public ObservableCollection<IViewModelBase> DocumentFields { get; set; }
    }
}

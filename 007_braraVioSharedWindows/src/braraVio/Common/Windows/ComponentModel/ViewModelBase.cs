using System.ComponentModel;
using System.Windows;

namespace braraVio.Common.Windows.ComponentModel
{
    /// <summary>
    /// Base of the view models: a DependencyObject (dependency properties, Dispatcher) that also
    /// raises PropertyChanged for its plain properties.
    /// </summary>
    public abstract class ViewModelBase : DependencyObject, INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        protected internal void OnPropertyChanged(string propertyName) =>
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
    }
}

/*
 * Base class for bindable objects. SetProperty compares the backing field with the new value using
 * the type's default equality. Only when they differ does it store the value and raise
 * PropertyChanged with the calling property's name.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace braraVio.Outlook.Synchronisation.BusinessObjects.Models.Components
{
    public class Notifier : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        protected virtual void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        protected bool SetProperty<T>(ref T field, T newValue, [CallerMemberName] string propertyName = null)
        {
            // An equal value returns false and raises no event, so re-assigning the same value
            // never notifies listeners.
            if (EqualityComparer<T>.Default.Equals(field, newValue))
                return false;

            field = newValue;
            OnPropertyChanged(propertyName);
            return true;
        }
    }
}

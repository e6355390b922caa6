/*
 * Raises PropertyChanged through a private event, with SetValue storing a boxed value and raising
 * the event only when it differs from the stored one.
 */
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace braraVio.Metadata.Entity
{
    public abstract class NotifyingInstanceBase : INotifyPropertyChanged
    {
        private event PropertyChangedEventHandler _propertyChanged;

        public event PropertyChangedEventHandler PropertyChanged
        {
            add => _propertyChanged += value;
            remove => _propertyChanged -= value;
        }

        protected void OnPropertyChanged(string propertyName = null)
        {
            _propertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        protected void SetValue(ref object field, object value, [CallerMemberName] string propertyName = null)
        {
            if (field == null)
            {
                if (value == null)
                    return;

                // A placeholder that equals no value, so the comparison below fails and a first
                // non-null value is stored and announced.
                field = new object();
            }
            
            if (field.Equals(value))
                return;

            field = value;
            OnPropertyChanged(propertyName);
        }
    }
}

/*
 * Minimal INotifyPropertyChanged base. SetProperty stores a value and raises PropertyChanged only
 * when it differs under the default equality comparer, naming the calling member unless a name is
 * passed.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Components
{
  internal abstract class Notifier : INotifyPropertyChanged
  {
    public virtual event PropertyChangedEventHandler PropertyChanged;

    protected virtual void OnPropertyChanged([CallerMemberName] string propertyName = null)
    {
      PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
    }

    protected virtual bool SetProperty<T>(ref T field, T newValue, [CallerMemberName] string propertyName = null)
    {
      // Equal values, such as setting 5 over 5, return false and raise no event.
      if (EqualityComparer<T>.Default.Equals(field, newValue)) return false;
      field = newValue;
      OnPropertyChanged(propertyName);
      return true;
    }
  }
}

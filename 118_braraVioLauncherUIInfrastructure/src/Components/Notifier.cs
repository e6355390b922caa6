using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace braraVio.Launcher.UIInfrastructure.Components
{
    /// <summary>
    /// Base for bindable objects, raising PropertyChanged so bound views refresh.
    /// </summary>
    internal abstract class Notifier : INotifyPropertyChanged
    {
        /// <summary>
        /// Dieses Event wird aufgelöst, wenn eine Eigenschaft geändert wurde.
        /// </summary>
        public virtual event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Aktualisiert die Oberfläche durch das Auflösen des Events für eine Eigenschaft.
        /// </summary>
        /// <param name="propertyName">Der Name der Eigenschaft, die sich geändert hat.</param>
        protected virtual void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Ändert die ausgewählte Eigenschaft und raist das PropertyChanged()-Event.
        /// </summary>
        /// <param name="field"              >Die Variable, die als Referenz jetzt geändert wird.</param>
        /// <param name="newValue"           >Der neue Wert, auf den diese Variable geändert wird.</param>
        /// <param name="propertyName"       >Der Name der Eigenschaft, die sich geändert hat.</param>
        protected virtual bool SetProperty<T>(ref T field, T newValue, [CallerMemberName] string propertyName = null)
        {
            // An equal value returns false without raising the event, so re-assigning the same
            // value causes no redundant UI update.
            if (EqualityComparer<T>.Default.Equals(field, newValue))
                return false;

            // The field is written before the event is raised so handlers reading the property see
            // the new value.
            field = newValue;
            OnPropertyChanged(propertyName);
            return true;
        }
    }
}

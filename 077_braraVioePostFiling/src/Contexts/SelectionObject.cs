using System;
using braraVio.ePost.Contracts;

namespace braraVio.ePost.Filing.Contexts
{
    /// <summary>
    /// Basis der auswählbaren Einträge eines Schrittes (Fundstellen, Zieltabellen) und des
    /// Ablagekontexts: ein Auswahlzustand, dessen Änderung gemeldet wird.
    /// </summary>
    public abstract class SelectionObject : NotificationObject
    {
        private bool _isSelected;

        public event EventHandler SelectionChanged;

        public bool IsSelected
        {
            get { return _isSelected; }
            set
            {
                if (_isSelected == value) return;
                _isSelected = value;
                OnPropertyChanged(() => IsSelected);
                OnSelectionChanged(EventArgs.Empty);
            }
        }

        protected virtual void OnSelectionChanged(EventArgs e)
        {
            SelectionChanged?.Invoke(this, e);
        }
    }
}

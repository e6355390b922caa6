/*
 * Base view model for a dockable pane. Subclasses supply the title, tooltip, image and content id.
 * IsActive and IsSelected raise PropertyChanged, and then ActivationChanged or SelectionChanged,
 * but only when the value actually changes. By default a pane can be hidden but not closed.
 */
using System;
using System.Windows.Media;

namespace braraVio.ePost.Contracts
{
    public abstract class DockContext : NotificationObject, IDockObject
    {
        private bool _isActive;
        private bool _isSelected;

        public abstract string Tooltip { get; }
        public abstract string Title { get; }
        public abstract ImageSource Image { get; }
        public abstract string ContentId { get; }

        /// <summary>
        /// Setting the current value again raises nothing. A change first notifies bindings and
        /// then raises ActivationChanged, so handlers already see the new value through bindings.
        /// </summary>
        public virtual bool IsActive
        {
            get { return _isActive; }
            set
            {
                if (_isActive != value)
                {
                    _isActive = value;
                    OnPropertyChanged(() => IsActive);
                    OnActivationChanged(EventArgs.Empty);
                }
            }
        }

        public bool IsSelected
        {
            get { return _isSelected; }
            set
            {
                if (_isSelected != value)
                {
                    _isSelected = value;
                    OnPropertyChanged(() => IsSelected);
                    OnSelectionChanged(EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// Subclasses override these; the defaults mean a pane can be hidden but not closed.
        /// </summary>
        public virtual bool CanClose => false;
        public virtual bool CanHide => true;

        public event EventHandler ActivationChanged;

        protected virtual void OnActivationChanged(EventArgs e)
        {
            // The handler is copied to a local first, so an unsubscribe between the null check and
            // the call cannot leave a null delegate.
            EventHandler handler = ActivationChanged;
            if (handler != null)
            {
                handler(this, e);
            }
        }

        public event EventHandler SelectionChanged;
        
        protected virtual void OnSelectionChanged(EventArgs e)
        {
            EventHandler handler = SelectionChanged;
            if (handler != null)
            {
                handler(this, e);
            }
        }
    }
}

/*
 * Base class that raises PropertyChanged and PropertyChanging. Names can be given as strings, as
 * several strings at once, or as lambda expressions that PropertySupport turns into the property
 * name, so renames are checked at compile time.
 */
using System;
using System.ComponentModel;
using System.Linq.Expressions;

namespace braraVio.ePost.Contracts
{
    public abstract class NotificationObject : INotifyPropertyChanged, INotifyPropertyChanging
    {
        public event PropertyChangedEventHandler PropertyChanged;
        public event PropertyChangingEventHandler PropertyChanging;

        /// <summary>
        /// The handler is copied to a local first, so an unsubscribe on another thread cannot null
        /// it between check and call.
        /// </summary>
        protected virtual void OnPropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// A call with one string binds to the single-string overload; this one raises one event
        /// per name, in order.
        /// </summary>
        protected void OnPropertyChanged(params string[] propertyNames)
        {
            if (propertyNames == null)
                throw new ArgumentNullException(nameof(propertyNames));
            foreach (string name in propertyNames)
            {
                OnPropertyChanged(name);
            }
        }

        /// <summary>
        /// Example: OnPropertyChanged(() =&gt; IsBusy) raises "IsBusy"; a lambda that is not a
        /// property access throws ArgumentException.
        /// </summary>
        protected void OnPropertyChanged<T>(
            Expression<Func<T>> propertyExpression)
        {
            string name =
                PropertySupport.ExtractPropertyName(propertyExpression);
            OnPropertyChanged(name);
        }

        /// <summary>
        /// Raised before a change; NodeContext and DockContext only call the Changed variants.
        /// </summary>
        protected virtual void OnPropertyChanging(string propertyName)
        {
            PropertyChangingEventHandler handler = PropertyChanging;
            if (handler != null)
            {
                handler(this, new PropertyChangingEventArgs(propertyName));
            }
        }

        protected void OnPropertyChanging(params string[] propertyNames)
        {
            if (propertyNames == null)
                throw new ArgumentNullException(nameof(propertyNames));
            foreach (string name in propertyNames)
            {
                OnPropertyChanging(name);
            }
        }

        /// <summary>
        /// Resolves the name the same way as the changed variant.
        /// </summary>
        protected void OnPropertyChanging<T>(
            Expression<Func<T>> propertyExpression)
        {
            string name =
                PropertySupport.ExtractPropertyName(propertyExpression);
            OnPropertyChanging(name);
        }
    }
}

/*
 * Base class that raises PropertyChanged and PropertyChanging by a single name, by a list of
 * names, or by a property lambda that SysExpression.ExtractPropertyName turns into a name. Every
 * overload ends in the virtual single-name method for its event, so a derived override there sees
 * every raise.
 */
using System;
using System.ComponentModel;
using System.Linq.Expressions;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Components
{
  public abstract class NotifierOld : INotifierOld
  {
    public event PropertyChangedEventHandler PropertyChanged;

    protected virtual void OnPropertyChanged(string propertyName)
    {
      // Copies the handler to a local, so an unsubscribe between the null check and the call
      // cannot leave a null delegate to invoke.
      PropertyChangedEventHandler propertyChangedEvent = this.PropertyChanged;
      if (propertyChangedEvent == null)
        return;
      propertyChangedEvent(this, new PropertyChangedEventArgs(propertyName));
    }

    protected void OnPropertyChanged(params string[] propertyNames)
    {
      // A null array throws, while an empty array simply raises nothing. A call with one string
      // argument binds to the virtual string overload, not to this one.
      if (propertyNames == null)
        throw new ArgumentNullException("propertyNames");
      foreach (string propertyName in propertyNames)
        this.OnPropertyChanged(propertyName);
    }

    protected void OnPropertyChanged<T>(Expression<Func<T>> propertyExpression)
    {
      // The name comes from the lambda through the shared helper and is then raised through the
      // virtual overload.
      string propertyName = SysExpression.ExtractPropertyName<T>(propertyExpression);
      this.OnPropertyChanged(propertyName);
    }

    public event PropertyChangingEventHandler PropertyChanging;

    protected virtual void OnPropertyChanging(string propertyName)
    {
      PropertyChangingEventHandler changingEventHandler = this.PropertyChanging;
      if (changingEventHandler != null)
        changingEventHandler(this, new PropertyChangingEventArgs(propertyName));
    }

    protected void OnPropertyChanging(params string[] propertyNames)
    {
      // Same null and empty rules as the PropertyChanged list overload.
      if (propertyNames == null)
        throw new ArgumentNullException("propertyNames");
      foreach (string propertyName in propertyNames)
        this.OnPropertyChanging(propertyName);
    }

    protected void OnPropertyChanging<T>(Expression<Func<T>> propertyExpression)
    {
      string propertyName = SysExpression.ExtractPropertyName<T>(propertyExpression);
      this.OnPropertyChanging(propertyName);
    }
  }
}

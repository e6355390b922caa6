/*
 * Exports a command whose availability follows the imported filing context's connection state:
 * once imports are satisfied it re-raises CanExecuteChanged on every ConnectionStateChanged, so
 * bound controls requery CanExecute.
 */
using System;
using System.ComponentModel.Composition;
using System.Windows.Input;
using braraVio.ePost.Filing.Contexts;

namespace braraVio.ePost.Filing.Commands
{
  [Export]
  public sealed class ConnectionCommand : ICommand, IPartImportsSatisfiedNotification
  {
    public event EventHandler CanExecuteChanged;

    public bool CanExecute(object parameter)
    {
      return ArchiveObject.IsConnected;
    }

    private void OnCanExecuteChanged()
    {
      CanExecuteChanged?.Invoke(this, EventArgs.Empty);
    }

    public void Execute(object parameter)
    {
    }

    void IPartImportsSatisfiedNotification.OnImportsSatisfied()
    {
      // Subscribed here rather than in a constructor because ArchiveObject is still null until the
      // import is satisfied.
      ArchiveObject.ConnectionStateChanged += (sender, e) => OnCanExecuteChanged();
    }

    #region Properties

    [Import]
    public FilingContext ArchiveObject { get; set; }

    #endregion Properties
  }
}

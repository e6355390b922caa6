/*
 * Brings a record into view in the host application, driven by an IFocusable that supplies the
 * record Oid, the table name and a callback deciding whether focusing is allowed. CanExecute needs
 * a connection and that callback's approval; connection or focusability changes re-raise
 * CanExecuteChanged. Execute looks the table up by name, finds the record and, only if found,
 * shows the table and activates the window. Detach removes the two constructor subscriptions.
 */
using System;
using System.Reflection;
using System.Windows.Input;
using log4net;
using Microsoft.Practices.ServiceLocation;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing.Contexts;
using braraVio.Interop.DbServer;
using braraVio.Interop.Extensions;

namespace braraVio.ePost.Filing.Commands
{
  public sealed class FocusRecordCommand : ICommand
  {
    private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
    private const OrgDbNavEnum FindOidNavigation = OrgDbNavEnum.ORGDB_NAV_FORCEREAD;

    public FocusRecordCommand(IFocusable context)
    {
      FocusableObject = context;
      FocusableObject.CanFocusChanged += OnCanFocusChanged;
      FilingContext.ConnectionStateChanged += OnConnectionStateChanged;
    }

    #region Properties

    public FilingContext FilingContext => ServiceLocator.Current.GetInstance<FilingContext>();
    public IFocusable FocusableObject { get; private set; }

    #endregion Properties
    
    #region Methods

    public void Detach()
    {
      try
      {
        FilingContext.ConnectionStateChanged -= OnConnectionStateChanged;
        FocusableObject.CanFocusChanged -= OnCanFocusChanged;
      }
      finally
      {
      }
    }

    private void OnConnectionStateChanged(object sender, EventArgs e)
    {
      try
      {
        // Exceptions thrown by CanExecuteChanged subscribers are logged here instead of
        // propagating back to the event that fired.
        OnCanExecuteChanged();
      }
      catch (Exception ex)
      {
        Log.Error(ex.Message, ex);
      }
    }

    private void OnCanFocusChanged(object sender, EventArgs e)
    {
      try
      {
        OnCanExecuteChanged();
      }
      catch (Exception ex)
      {
        Log.Error(ex.Message, ex);
      }
    }

    public bool CanExecute(object parameter)
    {
      return FilingContext.IsConnected && FocusableObject.CanFocusCallback.Invoke();
    }

    public event EventHandler CanExecuteChanged;

    public void OnCanExecuteChanged()
    {
      CanExecuteChanged?.Invoke(this, EventArgs.Empty);
    }

    public void Execute(object parameter)
    {
      try
      {
        string recordOid = FocusableObject.RecordOid;
        string tableName = FocusableObject.FocusTable;
        var sessionProvider = ServiceLocator.Current.GetInstance<ISessionProvider>();
        using (var pool = new ComReleasePool())
        {
          Database database = sessionProvider.Session;
          var allTables = pool.Infuse(database.Tables);
          Table activeTable = pool.Infuse(allTables[tableName]);
          // A null or empty Oid or a failed lookup ends Execute silently, without showing the
          // table.
          bool isLoaded = !string.IsNullOrEmpty(recordOid) && activeTable.FindOid(recordOid, FindOidNavigation);
          if (!isLoaded)
            return;

          var app = sessionProvider.Application;
          // Runs inside the using block, so activeTable is still held by the pool while it is
          // shown.
          app.ShowTable(activeTable);
          app.SetActiveWindow();
        }
      }
      catch (Exception ex)
      {
        // Errors are only logged; nothing is shown to the user.
        Log.Error(ex.Message,ex);
      }
      finally
      {
      }
    }

    #endregion Methods
  }
}

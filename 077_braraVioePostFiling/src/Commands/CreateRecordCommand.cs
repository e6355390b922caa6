/*
 * Creates a record in the creator's table after locating the creator's master record, driven by an
 * IRecordCreator. The command is enabled only while connected, the target table allows insert and
 * write, and the creator's callback agrees; connection or creator changes re-raise
 * CanExecuteChanged. Execute finds the master record by Oid, shows the target table, runs the
 * new-record application command and reports the resulting record Oid to the creator. Detach
 * removes both constructor subscriptions.
 */
using System;
using System.Reflection;
using System.Windows;
using System.Windows.Input;
using log4net;
using Microsoft.Practices.ServiceLocation;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing.Contexts;
using braraVio.Interop.Extensions;

namespace braraVio.ePost.Filing.Commands
{
  public sealed class CreateRecordCommand : ICommand
  {
    private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
    private const Interop.Data.OrgDataCommandEnum EditNewRecordCommand = (Interop.Data.OrgDataCommandEnum)10100;

    public CreateRecordCommand(IRecordCreator creator)
    {
      RecordCreator = creator;
      RecordCreator.CanCreateRecordChanged += OnCanCreateRecordChanged;
      FilingContext.ConnectionStateChanged += OnConnectionStateChanged;
    }

    #region Properties

    public FilingContext FilingContext
      => ServiceLocator.Current.GetInstance<FilingContext>();

    public ISessionProvider SessionProvider
      => ServiceLocator.Current.GetInstance<ISessionProvider>();

    public IRecordCreator RecordCreator { get; set; }

    #endregion Properties
    
    #region Methods
    
    public void OnCanCreateRecordChanged(object sender, EventArgs e)
    {
      OnCanExecuteChanged();
    }

    public void OnConnectionStateChanged(object sender, EventArgs e)
    {
      OnCanExecuteChanged();
    }

    public bool CanExecute(object parameter)
    {
      // Checked first so the session is not asked for a table while disconnected.
      if (!FilingContext.IsConnected)
        return false;
      using (var pool = new ComReleasePool())
      {
        // The table is fetched anew on every requery and handed to the pool, so its lifetime ends
        // with the using block.
        var table = pool.Infuse(SessionProvider.Session.GetTableWithCleanUp(RecordCreator.Table.Name));
        return table.CanInsert && table.CanWrite && RecordCreator.CanCreateRecordCallback.Invoke();
      }
    }

    public event EventHandler CanExecuteChanged;

    private void OnCanExecuteChanged()
    {
      CanExecuteChanged?.Invoke(this, EventArgs.Empty);
    }

    public void Detach()
    {
      FilingContext.ConnectionStateChanged -= OnConnectionStateChanged;
      RecordCreator.CanCreateRecordChanged -= OnCanCreateRecordChanged;
    }

    public void Execute(object parameter)
    {
      try
      {
        var app = SessionProvider.Application;
        app.SetActiveWindow();

        using (var pool = new ComReleasePool())
        {
          var masterTable = pool.Infuse(SessionProvider.Session.GetTableWithCleanUp(RecordCreator.MasterRecord.TableName));
          string recordOid = RecordCreator.MasterRecord.RecordOid;
          // A null or empty Oid skips FindOid; either that or a failed lookup ends Execute without
          // creating anything.
          bool loaded = !string.IsNullOrEmpty(recordOid) && masterTable.FindOid(recordOid);
          if (!loaded)
          {
            Log.DebugFormat("Could not find record Oid: {0} or record Oid is null or empty,\n exit", recordOid ?? "\"empty\"");
            return;
          }

          var table = pool.Infuse(SessionProvider.Session.GetTableWithCleanUp(RecordCreator.Table.Name));
          app.ShowTable(table);

          app.ExecuteCommand(EditNewRecordCommand);
          // RecordOid is read after ExecuteCommand returns, so the creator gets the Oid the table
          // holds after the command ran.
          RecordCreator.OnRecordCreated(table.RecordOid);
        }

      }
      catch (Exception ex)
      {
        // Any failure is logged and also shown to the user as the full exception text.
        Log.Error("error", ex);
        MessageBox.Show(ex.ToString());
      }
    }
    #endregion Methods
  }
}

/*
 * Starts a new record in the table named by an injected record creator, but only after confirming
 * that the creator's master record can still be found. CanExecute requires three things: a
 * connection, insert and write rights on the target table, and the creator's own callback. Execute
 * finds the master record by OID, shows the target table, issues the edit-new-record command and
 * hands the resulting record OID back to the creator. Init must run before CanExecute, Execute or
 * Detach, because all three read the creator.
 */
using braraVio.Interop.DbServer;
using braraVio.Interop.Data;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.BraraVio;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using braraVio.Outlook.Synchronisation.Models.DTO.Results;
using System;
using System.Windows;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Commands.Filing;

public sealed class CreateRecordCommand : ICreateRecordCommand<GroupInfo, SearchConfiguration, ImportConfiguration>
{
    private readonly ISessionProvider _sessionProvider;
    /// <summary>
    /// Null until Init assigns it.
    /// </summary>
    private IRecordCreator<GroupInfo, SearchConfiguration, ImportConfiguration> _recordCreator;
    private IFilingContext<Models.DTO.Serialization.SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> _filingContext;
    private readonly IInstanceFactory _factory;

    public event EventHandler CanExecuteChanged;

    public CreateRecordCommand(ISessionProvider sessionProvider, IFilingContext<Models.DTO.Serialization.SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> filingContext, IInstanceFactory factory)
    {
        _sessionProvider = sessionProvider;
        _filingContext = filingContext;
        _factory = factory;
        _filingContext.ConnectionStateChanged += OnConnectionStateChanged;
    }

    /// <summary>
    /// Must be called before the command is queried, because CanExecute and Execute read the
    /// creator's table, master record and callback. The subscription here makes changes on the
    /// creator side re-raise CanExecuteChanged.
    /// </summary>
    public void Init(IRecordCreator<GroupInfo, SearchConfiguration, ImportConfiguration> creator)
    {
        _recordCreator = creator;
        _recordCreator.CanCreateRecordChanged += OnCanCreateRecordChanged;
    }

    public bool CanExecute(object parameter)
    {
        // Checked first, so no table is opened while there is no connection.
        if (!_filingContext.IsConnected)
            return false;

        // Tables obtained through Infuse belong to this pool, and the pool is disposed when the
        // method returns.
        using var releasePool = _factory.Create<IComReleasePool>();
        var table = releasePool.Infuse(_sessionProvider.Session.GetTableWithCleanUp(_recordCreator.Table.Name, _factory));
        return table.CanInsert && table.CanWrite && _recordCreator.CanCreateRecordCallback();
    }

    public void Execute(object parameter)
    {
        try
        {
            var app = _sessionProvider.Application;
            app.SetActiveWindow();
            using var releasePool = _factory.Create<IComReleasePool>();
            var masterTable = releasePool.Infuse(_sessionProvider.Session.GetTableWithCleanUp(_recordCreator.MasterRecord.TableName, _factory));
            var recordOid = _recordCreator.MasterRecord.RecordOid;
            // Returns without doing anything when the master record has no OID or FindOid cannot
            // find it. In that case no new record is started and the creator is not called.
            if (string.IsNullOrEmpty(recordOid) || !masterTable.FindOid(recordOid))
                return;

            var table = releasePool.Infuse(_sessionProvider.Session.GetTableWithCleanUp(_recordCreator.Table.Name, _factory));
            app.ShowTable(table);
            // table.RecordOid is read after the edit-new command has run, and that value is what
            // the creator receives in OnRecordCreated.
            app.ExecuteCommand(OrgDataCommandEnum.EDIT_NEW_RECORD);
            _recordCreator.OnRecordCreated(table.RecordOid);
        }
        catch (Exception e)
        {
            // Any exception from the steps above is shown to the user as its full text instead of
            // reaching the caller.
            MessageBox.Show(e.ToString());
        }
    }

    public void OnCanCreateRecordChanged(object sender, EventArgs e)
    {
        OnCanExecuteChanged();
    }

    public void OnConnectionStateChanged(object sender, EventArgs e)
    {
        OnCanExecuteChanged();
    }

    /// <summary>
    /// Removes the two subscriptions made by the constructor and by Init. It reads the creator, so
    /// it belongs after Init.
    /// </summary>
    public void Detach()
    {
        _filingContext.ConnectionStateChanged -= OnConnectionStateChanged;
        _recordCreator.CanCreateRecordChanged -= OnCanCreateRecordChanged;
    }

    private void OnCanExecuteChanged()
    {
        CanExecuteChanged?.Invoke(this, EventArgs.Empty);
    }
}

/*
 * Drives a command that brings one database record into view: Execute looks up the focusable
 * object's record oid in its named table through the session provider and, on a match, shows that
 * table and activates the application window. CanExecute needs both a connected filing context and
 * the focusable object's CanFocusCallback to return true. Assigning FocusableObject subscribes to
 * its focus-change event and to the context's connection-state event, and both re-raise
 * CanExecuteChanged. Detach removes those handlers, so FocusableObject must be assigned before
 * CanExecute or Detach is called.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.BraraVio;
using braraVio.Outlook.Synchronisation.Models.DTO.Results;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using System;
using System.Windows.Input;


namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Commands.Filing
{
    internal sealed class FocusRecordCommand : IFocusRecordCommand
    {
        private IFocusable _focusableObject;
        /// <summary>
        /// Kept so that Detach unsubscribes from the same context instance the setter subscribed
        /// to.
        /// </summary>
        private IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> _subscribedContext;
        private readonly IInstanceFactory _factory;


        public FocusRecordCommand(IInstanceFactory factory)
        {
            _factory = factory;
        }


        #region ICommand implementation
        public event EventHandler CanExecuteChanged;


        public bool CanExecute(object parameter)
        {
            return FilingContext.IsConnected && FocusableObject.CanFocusCallback();
        }


        public void Execute(object parameter)
        {
            // Table objects passed to Infuse are registered with this pool, which is disposed only
            // after the table has been shown.
            using (var releasePool = _factory.Create<API.Interfaces.Managers.Interops.IComReleasePool>())
            {
                // Any exception during lookup or display is caught and ignored, so a failed focus
                // attempt ends the command quietly.
                try
                {
                    var oid = FocusableObject?.RecordOid;
                    var focusTable = FocusableObject?.FocusTable;

                    var provider = _factory.Create<API.Interfaces.DataAccess.Providers.ISessionProvider>();
                    var session = provider?.Session;
                    var tables = releasePool.Infuse(session?.Tables);
                    var table = releasePool.Infuse(tables[focusTable]);
                    // Stops before showing anything when the oid is null or empty, or when FindOid
                    // with OrgDbUnique reports no match.
                    if (string.IsNullOrEmpty(oid) || !table.FindOid(oid, Interop.DbServer.OrgDbNavEnum.OrgDbUnique))
                    {
                        return;
                    }

                    // Activating the window after ShowTable brings the application to the front
                    // with the found record's table displayed.
                    provider?.Application.ShowTable(table);
                    provider?.Application.SetActiveWindow();
                }
                catch (Exception) { }
            }
        }


        public void Detach()
        {
            _subscribedContext.ConnectionStateChanged -= OnConnectionStateChanged;
            FocusableObject.CanFocusChanged -= OnCanFocusChanged;
        }
        #endregion ICommand implementation




        #region IFocusRecordCommand implementation
        public IFocusable FocusableObject
        {
            get
            {
                return _focusableObject;
            }
            set
            {
                _focusableObject = value;
                _focusableObject.CanFocusChanged += OnCanFocusChanged;
                _subscribedContext = FilingContext;
                _subscribedContext.ConnectionStateChanged += OnConnectionStateChanged;
            }
        }
        #endregion IFocusRecordCommand implementation




        #region Private methods        
        public IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> FilingContext
        {
            get
            {
                // A filing context is requested from the factory on every access; Detach uses the
                // one that the setter subscribed to.
                return _factory.Create<IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs>>();
            }
        }


        /// <summary>
        /// Bound controls re-query CanExecute when this fires; with no handler attached the call
        /// does nothing.
        /// </summary>
        public void OnCanExecuteChanged()
        {
            CanExecuteChanged?.Invoke(this, EventArgs.Empty);
        }


        /// <summary>
        /// Exceptions from CanExecuteChanged handlers are swallowed here so they do not reach
        /// whatever raised the connection-state event.
        /// </summary>
        private void OnConnectionStateChanged(object sender, EventArgs e)
        {
            try
            {
                OnCanExecuteChanged();
            }
            catch (Exception) { }
        }


        private void OnCanFocusChanged(object sender, EventArgs e)
        {
            try
            {
                OnCanExecuteChanged();
            }
            catch (Exception) { }
        }
        #endregion Private methods
    }
}

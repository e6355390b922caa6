/*
 * Tracks how filing goes for one fileable item, for display. Init binds the item, whose Text and
 * Image are exposed. Notify copies each state change, rebuilds the error list and, on a successful
 * state, records the destination table and record oid. A focus command, given this observer as its
 * target in the constructor, can jump to that record once CanFocusCallback holds. CanFocusChanged
 * is raised after every Notify, and Dispose detaches the command.
 */
using braraVio.Outlook.Synchronisation.API.Enums.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Common.Exceptions;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Results;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.UIInfrastructure.Components;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows.Media;
using System;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.ViewModels.Contexts
{
    internal sealed class FilingObserver : NotifierOld, IFilingObserver
    {
        private readonly IInstanceFactory _factory;

        private IFileable _archivable;

        private ArchivingState _state;

        private readonly ObservableCollection<IErrorContext> _errors;

        public event System.EventHandler CanFocusChanged;



        public FilingObserver(IInstanceFactory factory, IFocusRecordCommand focusRecordCommand)
        {
            _factory = factory;
            FocusRecordCommand = focusRecordCommand;
            // Registers this observer as the command's target, so the command can read FocusTable,
            // RecordOid and CanFocusCallback from it.
            FocusRecordCommand.FocusableObject = this;
            _errors = new ObservableCollection<IErrorContext>();
        }



        public void Init(IFileable archivable)
        {
            _archivable = archivable;
        }

        public IFocusRecordCommand FocusRecordCommand { get; }

        public string DestinationTable { get; private set; }

        /// <summary>
        /// Hides the base member with the fileable's text; Init must have run before it is read.
        /// </summary>
        public new string Text => _archivable.Text;

        public new ImageSource Image => _archivable.Image;

        public ObservableCollection<IErrorContext> Errors => _errors;

        public ArchivingState State
        {
            get => _state;
            set
            {
                if (_state == value)
                    return;

                _state = value;
                OnPropertyChanged(() => State);
            }
        }

        public IFileable Fileable => _archivable;

        /// <summary>
        /// Covers the same two states as CanFocusCallback, so an item can be focused exactly when
        /// it was filed successfully.
        /// </summary>
        public bool IsFiledSuccessfully => State == ArchivingState.TargetChanged || State == ArchivingState.TargetAssociated;

        public string RecordOid { get; private set; }

        public System.Func<bool> CanFocusCallback => () => State == ArchivingState.TargetAssociated || State == ArchivingState.TargetChanged;

        public string FocusTable => DestinationTable;



        public void Notify(IArchivingStateChangedArgs args)
        {
            State = args.State;

            // Each notification replaces the error list instead of appending, wrapping every
            // exception in a factory-made IErrorContext.
            Errors.Clear();
            Errors.AddRange(args.ErrorsAndWarnings.Select(x =>
            {
                IErrorContext errorContext = _factory.Create<IErrorContext>();
                errorContext.Exception = x;
                return errorContext;
            }));

            // Other states leave DestinationTable and RecordOid as the last successful
            // notification set them.
            if (State is ArchivingState.TargetAssociated or ArchivingState.TargetChanged)
            {
                DestinationTable = args.DestinationTable;
                RecordOid = args.AssignedRecordOid;
            }

            // Raised after every notification, even when State did not change, so listeners
            // re-check CanFocusCallback.
            OnCanFocusChanged();
        }

        public void OnCanFocusChanged()
        {
            CanFocusChanged?.Invoke(this, System.EventArgs.Empty);
        }

        public void Dispose()
        {
            FocusRecordCommand?.Detach();
        }
    }
}

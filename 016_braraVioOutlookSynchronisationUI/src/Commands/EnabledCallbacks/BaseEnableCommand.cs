/*
 * Base for button commands whose enabled state depends on the filing context being connected and
 * on the current selection. The constructor stores its dependencies and calls Initialize.
 * Initialize makes connection-state changes and selection changes raise CanExecuteChanged, so
 * bound controls query CanExecute again. The default CanExecute allows only message and attachment
 * items. Subclasses override CanExecute to change that set of types, or override Execute to write
 * a flag on the context; Execute itself does nothing here.
 */
using System;
using System.Linq;
using System.Windows.Input;

using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.EnabledCallbacks;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Models.DTO.Results;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Commands.EnabledCallbacks {
    internal abstract class BaseEnableCommand : IBaseEnableCommand, ICommand, IInitializable {
        protected readonly Lazy<IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs>> LazyFilingContext;
        protected readonly IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> FilingContext;
        protected readonly ISessionProvider SessionProvider;
        protected readonly IElementSelectionSource SelectionSource;

        public virtual event EventHandler CanExecuteChanged;

        protected BaseEnableCommand( IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> filingContext,
                ISessionProvider sessionProvider, IElementSelectionSource elementSelectionSource, IInstanceFactory factory) {
            this.FilingContext = filingContext;
            this.SessionProvider = sessionProvider;
            this.SelectionSource = elementSelectionSource;

            // The lambda returns the constructor argument, so LazyFilingContext.Value and
            // FilingContext are one and the same object.
            LazyFilingContext = new Lazy<IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs>>(() => {
                return filingContext;
            });
            // Runs before any derived constructor body, and every derived constructor shown here
            // is empty. Calling Initialize a second time would subscribe the handlers twice.
            Initialize();
        }

        public virtual bool CanExecute(object parameter) {
            bool result;

            // A disconnected context disables the command whatever is selected.
            if (!LazyFilingContext.Value.IsConnected) {
                return false;
            }

            // Only the first IFileable in selection order decides the result. For example, a
            // selection of a contact followed by a message yields the contact, so the result is
            // false.
            var selectedFileables = this.SelectionSource.SelectedElements.OfType<IFileable>();

            var fileable = selectedFileables.FirstOrDefault();
            if (fileable == null)
                return false;

            switch (fileable.DataType) {
                case "braraVio.Message":
                case "braraVio.Attachment":
                    result = true;
                    break;

                default:

                    result = false;
                    break;
            }

            return result;
        }

        public virtual void Execute(object parameter) {
        }

        public void Initialize() {
            this.LazyFilingContext.Value.ConnectionStateChanged += (sender, e) => {
                this.OnCanExecuteChanged(EventArgs.Empty);
            };

            // The selection source's SelectionChanged is routed through
            // OnSearchCategoryCollectionChanged, which any subclass can override.
            this.SelectionSource.SelectionChanged += OnSearchCategoryCollectionChanged;
        }

        /// <summary>
        /// Swallows any exception thrown by CanExecuteChanged subscribers, so a failing subscriber
        /// does not propagate back into the selection source. The connection-state path has no such
        /// catch.
        /// </summary>
        protected virtual void OnSearchCategoryCollectionChanged(object sender, EventArgs e) {
            try {
                this.OnCanExecuteChanged(EventArgs.Empty);
            }
            catch (Exception) {
            }
        }

        protected virtual void OnCanExecuteChanged(EventArgs e) {
            this.CanExecuteChanged?.Invoke(this, e);
        }
    }
}

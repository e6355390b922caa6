/*
 * Toggle-button command that copies the button's pressed state into the filing context's
 * DeleteAfterArchiving flag. The enabled state comes from the base class: the context must be
 * connected and the first selected fileable must be a message or an attachment. Execute accepts
 * only a bool parameter.
 */
using System;
using System.Diagnostics;
using System.Windows;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.EnabledCallbacks;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Models.DTO.Results;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Commands.EnabledCallbacks {
    internal class DeleteAfterFilingButtonEnableCommand : BaseEnableCommand, IDeleteAfterFilingButtonEnableCommand {

        public DeleteAfterFilingButtonEnableCommand( IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> filingContext,
                ISessionProvider sessionProvider,IElementSelectionSource elementSelectionSource, IInstanceFactory factory) :base(filingContext, sessionProvider, elementSelectionSource, factory)
        {
        }
        /// <summary>
        /// async void, so the try/catch here is the only handler for failures. Because InvokeAsync
        /// queues the assignment, Execute returns to its caller before the flag is actually set.
        /// </summary>
        public override async void Execute(object parameter) {
            try {
                bool pressed;

                // A boxed true sets pressed to true. A null or a string such as "true" throws
                // ArgumentException, which is printed to debug output, and the flag keeps its old
                // value.
                if (parameter is bool) {
                    pressed = (bool)parameter;
                }
                else {
                    throw new ArgumentException("Der Parameter muss ein boolescher Wert sein.");
                }

                // The assignment runs on the application dispatcher with the captured pressed
                // value, which requires Application.Current to be non-null.
                await Application.Current.Dispatcher.InvokeAsync(new Action(()=> {
                    this.FilingContext.DeleteAfterArchiving = pressed;
                    }));
            }
            catch (Exception ex) {
                Debug.Print(ex.ToString());
            }
            finally {
            }
        }
    }
}

/*
 * View-model for one error. It wraps an IOrgErrorsAndWarnings and exposes a read-only Message text
 * and a command that copies to the clipboard.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components;
using braraVio.Outlook.Synchronisation.API.Interfaces.Common.Exceptions;
using System.Windows.Input;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts
{
    public interface IErrorContext : INotifierOld
        
    {
        // Fields:------------

        IOrgErrorsAndWarnings Exception { get; set; }
        string Message { get; }
        ICommand CopyToClipboardCommand { get; }
    }
}

/*
 * Command that acts on an IFocusable target set through FocusableObject; OnCanExecuteChanged is
 * the hook owners call when executability may have changed.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using System.Windows.Input;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Filing
{
    public interface IFocusRecordCommand : ICommand
    {
        IFocusable FocusableObject { get; set; }

        // Commands will also get detached by themselves...
        void Detach();
        void OnCanExecuteChanged();
    }
}

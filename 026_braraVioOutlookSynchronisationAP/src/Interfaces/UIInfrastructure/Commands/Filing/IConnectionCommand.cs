/*
 * Filing command contract that combines the System.Windows.Input ICommand with the MEF
 * notification raised once imports are satisfied, and carries a settable filing context.
 */
#region USING_DIRECTIVES

using System.ComponentModel.Composition;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;

#endregion

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Filing
{
    public interface IConnectionCommand<Tc, Tsc, Tic, Tgi, Ticce> : System.Windows.Input.ICommand, IPartImportsSatisfiedNotification
        where Tc : class
        where Tsc : class where Tic : class where Tgi : class where Ticce : class { IFilingContext<Tc, Tsc, Tic, Tgi, Ticce> ArchiveObject { get; set; } }
}

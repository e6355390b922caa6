/*
 * Control-side contract for the archiving view: WinForms layout through Dock and Visible, the
 * bound IFilingContext, and thread marshalling through ISynchronizeInvoke.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Controls
{
    public interface IArchivingControl<Tc, Tsc, Tic, Tgi, Ticce> : ISynchronizeInvoke
        where Tc : class
        where Tsc : class
        where Tic : class
        where Tgi : class
        where Ticce : class
    {
        DockStyle Dock { get; set; }
        bool Visible { get; set; }
        IFilingContext<Tc, Tsc, Tic, Tgi, Ticce> FilingContext { get; set; }
        IAsyncResult BeginInvoke(Delegate method);
        /// <summary>
        /// The new modifier hides ISynchronizeInvoke.Invoke, which has the same signature, so an
        /// implementer may supply different bodies for the two.
        /// </summary>
        new object Invoke(Delegate method, params object[] args);
    }
}

/*
 * Automation contract of the add-in. It registers or drops an application object and runs full,
 * appointment-only or contact-only synchronisation as tasks. It can also cancel a run and reports
 * IsBusy; all arguments are passed as object.
 */
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.AddIn.Automation
{
    public interface IComApplication
    {
        bool IsBusy { get; }

        void Register(object application);
        void Drop(object application);
        void CancelSynchronization();
        Task Synchronize(object isShowmessage);
        Task SynchronizeAppointment(object table);
        Task SynchronizeAppointments(object isShowMessage);
        Task SynchronizeContact(object table);
        Task SynchronizeContacts(object isShowMessage);
    }
}

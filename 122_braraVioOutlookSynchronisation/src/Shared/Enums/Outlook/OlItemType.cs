/*
 * Outlook item kinds; None, zero, is what an unset value reads.
 */
namespace braraVio.Outlook.Synchronisation.Shared.Enums.Outlook
{
    public enum OlItemType : int
    {
        None = 0,
        Contact = 1,
        Appointment = 2,
        Task = 3,
        Email = 4
    }
}

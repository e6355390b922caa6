/*
 * Kinds of CRM activity: Termin marks an appointment, and Default covers any other.
 */
namespace braraVio.Outlook.Synchronisation.API.Enums.BraraVio
{
    public enum ActivityType
    {
        Default,
        Termin,
    }
}

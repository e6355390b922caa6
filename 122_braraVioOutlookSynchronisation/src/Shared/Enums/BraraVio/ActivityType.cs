/*
 * Activity kinds; Default is zero, so an unset field reads Default.
 */
namespace braraVio.Outlook.Synchronisation.Shared.Enums.BraraVio
{
    public enum ActivityType : int
    {
        Default = 0,
        Termin = 1
    }
}

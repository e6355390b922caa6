/*
 * Save locations stored in a byte; Default is zero, the unset value.
 */
namespace braraVio.Outlook.Synchronisation.Shared.Enums.BraraVio
{
    public enum SaveLocations : byte
    {
        Default = 0,
        Internal = 1,
        External = 2
    }
}

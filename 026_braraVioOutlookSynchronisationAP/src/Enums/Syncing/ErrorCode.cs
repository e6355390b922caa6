/*
 * HRESULT-style failure codes. The type is uint because both values exceed int.MaxValue, and the
 * Fms names are aliases of the two codes.
 */
namespace braraVio.Outlook.Synchronisation.API.Enums.Syncing
{
    public enum ErrorCode : uint
    {
        E_NO_CONNECTION     = 0x80040001,
        E_NOT_INITIALIZED   = 0X80040002,
        // The spellings of the Outlook add-in (046).
        FmsNoConnection = E_NO_CONNECTION,
        FmsNotInitialized = E_NOT_INITIALIZED,
    }
}

/*
 * Sync error codes typed UInt32 because both values exceed Int32.MaxValue.
 */
using System;

namespace braraVio.Outlook.Synchronisation.Shared.Enums.Syncing
{
    public enum ErrorCode : UInt32
    {
        E_NO_CONNECTION = 0x80043001,
        E_NOT_INITIALIZED = 0x80043002
    }
}

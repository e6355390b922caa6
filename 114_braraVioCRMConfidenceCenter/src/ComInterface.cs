/*
 * Defines the dual COM contract through which callers check credentials and send SMS messages.
 */
using System;
using System.Runtime.InteropServices;

namespace braraVio.CRM.ConfidenceCenter
{
    /// <summary>
    /// This fixed GUID identifies the interface to COM, so clients registered against it depend on
    /// it staying unchanged.
    /// </summary>
    [Guid("B062D655-A3E0-4060-89E3-F5C487068FD5")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface ComInterface
    {
        bool CheckAuthentication(string username, string password);

        void SendSms(string username, string password, string number, string message, SmsType type, string sender, DateTime timeToDeliver, bool needsApproval);
    }
}

/*
 * Declares the three account kinds, numbered 1 to 3, and a dual COM interface. Through it, callers
 * configure against a given database the tenant account, one user's account or settings, or the
 * accounts of all users.
 */
using System;
using System.Runtime.InteropServices;

using _Database = braraVio.Interop.DbServer._Database;
using _User = braraVio.Interop.DbServer.User;

namespace braraVio.Components.HTMLEMails.GUI
{
#region Interface

    public enum AccountTypes
    {
        /// <summary>
        /// User
        /// </summary>
        User = 1,
        /// <summary>
        /// CSTM User
        /// </summary>
        CstmUser = 2,
        /// <summary>
        /// Tenant
        /// </summary>
        Tenant = 3,
    }

    /// <summary>
    /// Dual means COM clients can call through both the vtable and IDispatch. The fixed GUID
    /// identifies the interface to those clients.
    /// </summary>
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [Guid("D26B4048-B15C-4502-8443-FBD534EA693F")]
    public interface IAccountConfiguration
    {
        void ConfigureTenantAccount(braraVio.Interop.DbServer.Database odb);
        /// <summary>
        /// isCstm defaults to false, so callers that leave it out configure the regular user
        /// account.
        /// </summary>
        void ConfigureUserAccount(braraVio.Interop.DbServer.Database odb, braraVio.Interop.DbServer.User user, bool isCstm = false);
        void ConfigureUserSettings(braraVio.Interop.DbServer.Database odb, braraVio.Interop.DbServer.User user);
        void ConfigureUsersAccounts(braraVio.Interop.DbServer.Database odb);
    }

#endregion



}

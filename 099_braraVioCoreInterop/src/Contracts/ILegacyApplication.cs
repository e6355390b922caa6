/*
 * Contract for the CRM desktop client's automation server: it exposes the client instance and its
 * current database, and it either opens a database file with given rights or takes one that is
 * already open.
 */
using System;
using System.Security;
using braraVio.Interop.Data;
using braraVio.Interop.DbServer;

namespace braraVio.Core.Interop.Contracts
{
    /// <summary>
    /// The CRM desktop client (its automation server).
    /// </summary>
    public interface ILegacyApplication : IDisposable
    {
        Application Instance { get; }

        ILegacyDatabase LegacyDatabase { get; }

        void OpenDatabase(string fileName, string userName, SecureString password, OrgDbAdminRightsEnum rights);

        void UseDatabase(ILegacyDatabase database);
    }
}

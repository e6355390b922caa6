/*
 * Contract for the OrgDb server: it opens a legacy database for a user, with or without a file
 * name or from configuration. It also exposes the open database, the file path, the user name and
 * the user's object id.
 */
using System;
using System.Security;
using braraVio.Core.Interop.Contracts.ComponentModel;

namespace braraVio.Core.Interop.Contracts
{
    /// <summary>
    /// The OrgDb server: opens a legacy database (.odb) for a user.
    /// </summary>
    public interface ILegacyDataServer : IDisposable
    {
        Guid CurrentUserObjectId { get; }

        ILegacyDatabase LegacyDatabase { get; set; }

        string OdbFilepath { get; set; }

        string Username { get; set; }

        void Close();

        void Login(string username, SecureString password);

        /// <summary>
        /// options is a bitwise combination of OrgDbOpenMode flags, and the default ORG_OPEN_NORMAL
        /// is 0, no flag set.
        /// </summary>
        ILegacyDatabase Open(string username, SecureString password, OrgDbOpenMode options = OrgDbOpenMode.ORG_OPEN_NORMAL);

        ILegacyDatabase Open(string fileName, string username, SecureString password, OrgDbOpenMode options = OrgDbOpenMode.ORG_OPEN_NORMAL);

        ILegacyDatabase OpenFromConfiguration();
    }
}

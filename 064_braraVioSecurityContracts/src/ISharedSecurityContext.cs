/*
 * The security context contract that ISecurityContext extends, with connection, comment, current
 * user, machine and session details, and the security data facade. It also looks up users and
 * permissions and handles login and logoff. Permission and user lookups take an object parameter
 * that carries either an id or a name, while GetUsersById takes Guids only.
 */
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using System;
using System.Collections.Generic;
using System.Net;
using System.Security;
using System.Threading.Tasks;

namespace braraVio.Security.Contracts
{
    public interface ISharedSecurityContext: IContextBase, IContextReference
    {
        string AuthenticationConnectionString { get; }
        string Comment { get; set; }
        IUser CurrentUser { get; }
        string MachineName { get; }
        ISecurityDataFacade SecurityDataFacade { get; }
        ISessionInfo SessionInfo { get; }

        IPermission GetPermission(object objectIdOrName, bool fullGraph = true);
        Task<IPermission> GetPermissionAsync(object objectIdOrName, bool fullGraph = true);
        IUser GetUser(object objectIdOrName);
        Task<IUser> GetUserAsync(object objectIdOrName);
        IEnumerable<IUser> GetUsersById(IEnumerable<Guid> userIds);
        Task<IEnumerable<IUser>> GetUsersByIdAsync(IEnumerable<Guid> userIds);
        /// <summary>
        /// Login options are optional and default to null, and the async login has an overload that
        /// takes a CancellationToken before the options.
        /// </summary>
        ISessionInfo Login(NetworkCredential credential, ILoginOptions options = null);
        Task<ISessionInfo> LoginAsync(NetworkCredential credential, ILoginOptions options = null);
        Task<ISessionInfo> LoginAsync(NetworkCredential credential, System.Threading.CancellationToken cancelLogin, ILoginOptions options = null);
        void Logoff();
    }
}

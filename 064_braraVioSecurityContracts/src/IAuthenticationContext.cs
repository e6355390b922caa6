/*
 * A disposable context that exposes authentication records as a query and looks up a trustee's
 * stored hash asynchronously.
 */
using System;
using System.Linq;
using System.Threading.Tasks;

namespace braraVio.Security.Contracts
{
    public interface IAuthenticationContext: IDisposable
    {
        IQueryable<IAuthenticationInfo> AuthenticationsReadonly { get; }

        Task<string> GetAuthenticationHashAsync(Guid trusteeObjectId);
    }
}

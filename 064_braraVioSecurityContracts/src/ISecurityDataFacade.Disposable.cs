using System;

namespace braraVio.Security.Contracts
{
    /// <summary>
    /// The security context owns the facade it resolves and disposes it (synchronously and
    /// asynchronously) when a user logs in and when the context itself is disposed.
    /// </summary>
    public partial interface ISecurityDataFacade : IDisposable, IAsyncDisposable
    {
    }
}

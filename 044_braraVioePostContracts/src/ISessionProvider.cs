using System;
using braraVio.Interop.DbServer;

namespace braraVio.ePost.Contracts
{
    /// <summary>
    /// The CRM client that the add-in works with: its application, the session the user works in
    /// and a second session for background work.
    /// </summary>
    public interface ISessionProvider
    {
        event EventHandler TableChanged;

        braraVio.Interop.Data.Application Application { get; }

        Database Session { get; }

        Database BackgroundSession { get; }
    }
}

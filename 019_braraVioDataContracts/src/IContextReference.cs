/*
 * Context identity: connection string, module name and title are settable; the instance id is
 * read-only.
 */
using System;

namespace braraVio.Data.Contracts
{
    public interface IContextReference
    {
        string ConnectionString { get; set; }
        Guid InstanceId { get; }
        string ModuleName { get; set; }
        string Title { get; set; }
    }
}

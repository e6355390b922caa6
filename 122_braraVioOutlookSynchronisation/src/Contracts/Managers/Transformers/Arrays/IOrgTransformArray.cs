/*
 * Turns a two-dimensional value array into a T synchronously; out T lets derived-type transformers
 * serve base-type callers.
 */
using braraVio.Outlook.Synchronisation.Contracts.BusinessObjects.Models.Cruds;
using System.Threading;

namespace braraVio.Outlook.Synchronisation.Contracts.Managers.Transformers.Arrays
{
    public interface IOrgTransformArray<out T>
    {
        IOrgRead OrgRead { get; set; }

        T Process(object[,] values, CancellationToken token);
    }
}

/*
 * Turns a two-dimensional value array into a T asynchronously, using an Outlook NameSpace, the
 * isContactCheck flag, exceptionalOlFields and a cancellation token.
 */
using braraVio.Outlook.Synchronisation.Contracts.BusinessObjects.Models.Cruds;
using System.Threading;
using System.Threading.Tasks;
using OlInterop = Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook.Synchronisation.Contracts.Managers.Transformers.Arrays
{
    public interface IOlTransformArray<T>
    {
        IOlRead OlReadData { get; set; }

        Task<T> Process(object[,] values, OlInterop.NameSpace nameSpace, bool isContactCheck,
            string[] exceptionalOlFields, CancellationToken token);
    }
}

using System.Threading;
using System.Threading.Tasks;
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Outlook;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Transformers.Arrays
{
    /// <summary>
    /// Turns the rows of an Outlook Table into rows of objects.
    /// </summary>
    public interface IOlTransformArray<T>
    {
        IOlRead OlReadData { get; set; }
        Task<T> Process(object[,] values, NameSpace nameSpace, string[] exceptionalOlFields, CancellationToken token);
    }
}

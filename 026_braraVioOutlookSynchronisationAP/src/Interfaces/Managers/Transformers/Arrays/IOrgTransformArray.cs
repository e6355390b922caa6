using System.Threading;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Transformers.Arrays
{
    /// <summary>
    /// Turns the array of a CRM GetValues read (rows: fields, row -2 the record OID; columns: records)
    /// into rows of objects.
    /// </summary>
    public interface IOrgTransformArray<out T>
    {
        IOrgRead OrgRead { get; set; }
        T Process(object[,] values, CancellationToken token);
    }
}

using System.Collections.Generic;
using braraVio.Outlook.Synchronisation.API.Interfaces.Common.Exceptions;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Results
{
    /// <summary>
    /// The warnings of writing values into a record.
    /// </summary>
    public interface IWriteProcedureResult
    {
        IList<IWarning> Warnings { get; set; }
    }
}

using System.Collections.Generic;
using braraVio.Outlook.Synchronisation.API.Interfaces.Common.Exceptions;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Results;

namespace braraVio.Outlook.Synchronisation.Models.DTO.Results
{
    /// <inheritdoc />
    internal sealed class WriteProcedureResult : IWriteProcedureResult
    {
        /// <summary>
        ///     Initializes a new instance of the <see cref="WriteProcedureResult" /> class.
        /// </summary>
        public WriteProcedureResult() => Warnings = new List<IWarning>();

        /// <inheritdoc />
        public IList<IWarning> Warnings { get; set; }
    }
}

namespace braraVio.Outlook.Synchronisation.Common.Wrappers.Results
{
    using System.Collections.Generic;

    using API.Interfaces.Common.Wrappers.Results;

    using Exceptions;

    internal sealed class WriteProcedureResult : IWriteProcedureResult<Warning>
    {
        public WriteProcedureResult()
        {
            // Starts with an empty list so callers can add warnings without a null check.
            Warnings = new List<Warning>();
        }

        public IList<Warning> Warnings { get; set; }
    }
}

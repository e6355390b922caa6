/*
 * Declares a result contract whose settable list holds warnings, each typed as an exception.
 */
using System;
using System.Collections.Generic;


namespace braraVio.Outlook.Synchronisation.API.Interfaces.Common.Wrappers.Results
{
    public interface IWriteProcedureResult<T> where T : System.Exception { IList<T> Warnings { get; set; } }
}

/*
 * Outcome of a data operation: a success flag, an untyped result object and a list of errors.
 */
using System.Collections.Generic;
using braraVio.OrgDataFacade.Public.ComponentModel;

namespace braraVio.OrgDataFacade.ComponentModel
{
	[System.Serializable]
	public class DataOperationResult : IDataOperationResult
	{
		/// <summary>
		/// The list is created once and exposed without a setter, so callers add errors to it
		/// rather than replace it. It starts empty.
		/// </summary>
		private readonly IList<IDataOperationError> _errors = new List<IDataOperationError>();

		#region Implementation of IDataOperationResult

		public IList<IDataOperationError> Errors => _errors;

		public object Result { get; set; }

		public bool Success { get; set; }

		#endregion //Implementation of IDataOperationResult
	}
}

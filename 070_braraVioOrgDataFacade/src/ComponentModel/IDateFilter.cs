/*
 * Describes a date range together with a flag that says whether it is switched on.
 */
namespace braraVio.OrgDataFacade.ComponentModel {
	using braraVio.Interop.DbServer;
	using System;

	public interface IDateFilter {
		bool IsEnabled { get; }

		DateTime End { get; }

		DateTime Start { get; }
	}
}

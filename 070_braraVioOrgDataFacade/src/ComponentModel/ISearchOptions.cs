/*
 * Groups a search's settings: relational and date filters, creator and modifier users, a per-table
 * record cap, document inclusion and query type.
 */
namespace braraVio.OrgDataFacade.ComponentModel {
	using System.Collections.Generic;

	public interface ISearchOptions {
		IRelationalFilter RelationalFilter { get; set; }
		
		IDateFilter CreationDateFilter { get; set; }

		IDateFilter ModificationDateFilter { get; set; }

		IEnumerable<string> CreatedByUsers { get; set; }

		IEnumerable<string> ModifiedByUsers { get; set; }

		int MaxRecordsPerTable { get; set; }

		bool IncludeDocuments { get; set; }

		OrgDbQueryType QueryType { get; set; }
	}
}

/*
 * Describes one searchable field: its table and name, whether its length varies, and how searches
 * match it.
 */
namespace braraVio.OrgDataFacade.ComponentModel {
	
	public interface IOrgDbField {
		bool HasVariableLength { get; }

		bool IsInFullTextIndex { get; }

		string Name { get; }

		OrgDbMatchType MatchType { get; }

		string TableName { get; }

		string ToString();
	}
}

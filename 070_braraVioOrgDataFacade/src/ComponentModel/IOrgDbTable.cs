/*
 * Describes a database table for searching: its standard fields, its id and master-id columns, its
 * master and property tables, and the text and document fields a search can match. CheckOptions
 * tells whether the table fits a given set of search options.
 */
namespace braraVio.OrgDataFacade.ComponentModel {
	using System.Collections.Generic;
	using System.ComponentModel.DataAnnotations;
	using System.ComponentModel.DataAnnotations.Schema;

	public interface IOrgDbTable {
		bool CheckOptions(ISearchOptions options);

		bool HasCreatedByField { get; }

		bool HasCreatedOnField { get; }

		bool HasDocumentFields { get; }

		bool HasMaster { get; }

		bool HasModifiedByField { get; }

		bool HasModifiedOnField { get; }

		bool HasReadPermissionListPrq { get; }

		bool HasReadUserListPrq { get; }

		bool HasTenantField { get; }

		bool HasTextFields { get;}

		int Rank { get; }

		string IdField { get; }

		string MasterIdField { get; }

		string Name { get; }

		string RecordLabelExpression { get; }

		string RecordType { get; }

		/// <summary>
		/// This is the only member with a setter, so a table can be marked as a property table
		/// after it is built.
		/// </summary>
		bool IsPropertyTable { get; set; }

		IOrgDbTable MasterTable { get; }

		IEnumerable<IOrgDbField> DocumentFields { get; }

		IEnumerable<IOrgDbTable> PropertyTables { get; }

		IEnumerable<IOrgDbField> TextFields { get; }

		int UserMarkCookie { get; }

		bool IsDetailTableOf(string tableName);

		string ToString();

		int CompareTo(IOrgDbTable other);
	}
}

/*
 * Contract for model objects that load their values from the native database layer and write them
 * back. An object can be filled from a table, from the row of a bulk value Array chosen by index,
 * or set up as a new record. Save<T> then writes it through a Database and Table and returns an
 * IDataOperationResult.
 */
namespace braraVio.OrgDataFacade.ComponentModel {
	using braraVio.Interop.DbServer;
	using braraVio.OrgDataFacade.Public;
	using braraVio.OrgDataFacade.Public.ComponentModel;
	using braraVio.OrgDataFacade.Public.Model;
	using System;
	using System.Collections.Generic;
	using System.ComponentModel.DataAnnotations;
	using System.ComponentModel.DataAnnotations.Schema;
	using System.Runtime.Serialization;
	
	public interface IOrgDbAware {
		/// <summary>
		/// Both name lists are left out of data-contract serialization.
		/// </summary>
		[IgnoreDataMember]
		IEnumerable<string> FieldNames { get; }

		[IgnoreDataMember]
		IEnumerable<string> MandatoryFieldNames { get; }

		void Initialize(Database database, IEnumerable<string> fieldNames, Table table, IOrgDataProvider provider);

		void InitializeFrom<T>(Database database, IEnumerable<string> fieldNames, Table table, IOrgDataProvider provider);

		void InitializeFrom<T>(IEnumerable<string> fieldNames, int index, Array data, IOrgDataProvider provider);

		void InitializeNew(IEnumerable<string> fieldNames, Table table, IOrgDataProvider provider);

		IDataOperationResult Save<T>(Database database, Table table, DataOperationResult result) where T: IOrgDataIdentification;
	}
}

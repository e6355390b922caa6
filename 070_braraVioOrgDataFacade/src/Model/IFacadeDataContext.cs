/*
 * Entity Framework context holding the facade's index maps, table layouts and table-layout
 * mappings; it is disposable like any DbContext.
 */
namespace braraVio.OrgDataFacade.Model {
	using System;
	using System.Data.Entity;

	public interface IFacadeDataContext: IDisposable {
		DbSet<OrgDataIndexMapper> IndexMaps { get; set; }

		DbSet<OrgDataTableLayout> TableLayouts { get; set; }

		DbSet<OrgDataTableLayoutsMap> TableLayoutsMap { get; set; }
	}
}

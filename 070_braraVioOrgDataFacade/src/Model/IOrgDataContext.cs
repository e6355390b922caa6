/*
 * Entity Framework context for countries, documents and metadata that exposes DbContext's change
 * tracking, configuration and saving through the interface. It also maps an index position to an
 * oid string, and a Guid oid back to its position.
 */
namespace braraVio.OrgDataFacade.Model {
	using System;
	using System.Data.Entity;
	using System.Data.Entity.Infrastructure;
	using System.Threading.Tasks;

	public interface IOrgDataContext: IDisposable {
		DbSet<OrgDataCountry> Countries { get; set; }

		DbSet<OrgDataDocument> Documents { get; }

		DbSet<OrgDataMetadata> Metadata { get; }

		DbChangeTracker ChangeTracker { get; }

		DbContextConfiguration Configuration { get; }

		Database Database { get; }

		string GetOidInIndexByPosition(string tablename, string indexname, int position);

		int GetPositionInIndexByOid(string tablename, string indexname, Guid oid);

		int SaveChanges();

		Task<int> SaveChangesAsync();
	}
}

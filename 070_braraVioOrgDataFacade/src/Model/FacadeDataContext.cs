/*
 * Entity Framework context, opened with the connection string or name passed to DbContext,
 * exposing sets for index maps, table layouts and the layout map.
 */
using System.Data.Entity;

namespace braraVio.OrgDataFacade.Model
{
    public class FacadeDataContext : DbContext, IFacadeDataContext
    {
        public FacadeDataContext(string connectionString)
            : base(connectionString)
        {
        }

        public DbSet<OrgDataIndexMapper> IndexMaps { get; set; }

        public DbSet<OrgDataTableLayout> TableLayouts { get; set; }

        public DbSet<OrgDataTableLayoutsMap> TableLayoutsMap { get; set; }
    }
}

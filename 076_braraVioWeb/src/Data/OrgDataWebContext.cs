using System;
using System.Data.Entity;
using braraVio.PortalConnector.Contracts.Model;

namespace braraVio.Web.Data
{
    /// <summary>
    /// The site's own database: the browsers' device capabilities and the local OrgDb instances
    /// (their name and .odb path) that the "local" domain serves.
    /// </summary>
    public interface IOrgDataWebContext : IDisposable
    {
        IDbSet<OrgDataDeviceCaps> DeviceCaps { get; }

        IDbSet<OrgDbInstance> OrgDbInstances { get; }

        int SaveChanges();
    }

    /// <summary>
    /// The Entity Framework context of the site's database, named by its connection string
    /// ("OrgDataWebContext" in web.config).
    /// </summary>
    public class OrgDataWebContext : DbContext, IOrgDataWebContext
    {
        public OrgDataWebContext(string nameOrConnectionString)
            : base(nameOrConnectionString)
        {
        }

        public IDbSet<OrgDataDeviceCaps> DeviceCaps { get; set; }

        public IDbSet<OrgDbInstance> OrgDbInstances { get; set; }

        protected override void OnModelCreating(DbModelBuilder modelBuilder)
        {
            modelBuilder.Entity<OrgDbInstance>().HasKey(p => p.UniqueId).ToTable("OrgDbInstances");
        }
    }
}

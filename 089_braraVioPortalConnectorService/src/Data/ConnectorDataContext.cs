using braraVio.DataConnect.Model;
using System.Data.Entity;
using System.Linq;
using System.Collections.Generic;

namespace braraVio.PortalConnector.Service.Data
{
    public class ConnectorDataContext : DbContext
    {
        public DbSet<LocalDomain> Domains { get; set; }
        public DbSet<LocalOrgDbInstance> OdbInstances { get; set; }
        public DbSet<LocalProperty> Properties { get; set; }

        /// <summary>
        /// Adjusts this portal domain list as follows:
        ///     - All domains contained by this portal at the time when this method was called will be deleted,
        ///       if <paramref name="portalDomains"/> does not contain a domain with the same domain name.
        ///     - New domains will be added.
        ///     - Existing domains will be updated.
        ///     - The IsEnabled flag of existing portals will never be changed.
        /// </summary>
        /// <param name="portalDomains">The domains to adjust this portal's domain list to.</param>
        public void AdjustDomainList(IList<IPortalDomain> portalDomains)
        {
            var localDomains = this.Domains;

            //Add or adjust local domains
            foreach (var portalDomain in portalDomains)
            {
                // Runs one query per portal domain against the database.
                var localDomain = localDomains.FirstOrDefault(p => p.DomainName == portalDomain.DomainName);
                if (localDomain == null)
                {
                    localDomain = new LocalDomain(portalDomain);
                    this.Domains.Add(localDomain);
                }
                // Only Expires is refreshed for existing domains; IsEnabled is kept so local
                // enable/disable choices survive a sync.
                localDomain.Expires = portalDomain.Expires;
            }

            //Delete domains not in "portalDomains"
            foreach (var localDomain in localDomains)
                if (portalDomains.All(d => d.DomainName != localDomain.DomainName))
                    localDomains.Remove(localDomain);

            // All adds, updates and removals are written together in one SaveChanges.
            this.SaveChanges();
        }

        /// <summary>
        /// If this node has the domain registered, this enables or disables the domain (<paramref name="doRegister"/>).
        /// Otherwise, nothing will happen.
        /// </summary>
        /// <param name="domain">The domain to be registered or unregistered.</param>
        /// <param name="doRegister">Specifies whether the domain should be  registered or unregistered.</param>
        public void RegisterDomain(string domain, bool doRegister)
        {
            var localDomain = this.Domains.FirstOrDefault(d => d.DomainName == domain);
            if (localDomain == null)
                return;

            // Unknown domains are ignored, so this never creates a domain.
            localDomain.IsEnabled = doRegister;
            this.SaveChanges();
        }

        public ConnectorDataContext() : this("ConnectDataContext") { }
        public ConnectorDataContext(string connectionString) : base(connectionString)
        {
            // No initializer: the service never creates or migrates the schema; the tables must
            // already exist.
            Database.SetInitializer(new NullDatabaseInitializer<ConnectorDataContext>());
        }
    }
}

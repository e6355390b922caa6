/*
 * Maps one row of the "Domaenen" table to a domain record that also satisfies IPortalDomain, so
 * domains supplied by the portal can be stored locally.
 */
using braraVio.DataConnect.Model;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace braraVio.PortalConnector.Service.Data
{
    [Table("Domaenen")]
    public class LocalDomain : IPortalDomain
    {
        [Key]
        public string DomainName { get; set; }

        [Column("AblaufDatum")]
        public DateTime Expires { get; set; }

        public bool IsEnabled { get; set; }

        public LocalDomain() { }
        /// <summary>
        /// Copies all three values, IsEnabled included; AdjustDomainList uses this only for new
        /// domains and updates just Expires on existing ones.
        /// </summary>
        public LocalDomain(IPortalDomain domain)
        {
            this.DomainName = domain.DomainName;
            this.Expires = domain.Expires;
            this.IsEnabled = domain.IsEnabled;
        }
    }
}

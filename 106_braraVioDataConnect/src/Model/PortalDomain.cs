/*
 * Serializable record of a domain registered for a portal: its name, its expiry and whether it is
 * enabled.
 */
using System;
using System.Runtime.Serialization;

namespace braraVio.DataConnect.Model
{
   [DataContract]
   public class PortalDomain : IPortalDomain
   {
      [DataMember]
      public string DomainName { get; set; }

      [DataMember]
      public DateTime Expires { get; set; }

      [DataMember]
      public bool IsEnabled { get; set; }

      public PortalDomain()
      {
      }

      /// <summary>
      /// Domains are enabled unless isEnabled is passed as false.
      /// </summary>
      public PortalDomain(string domainName, DateTime expires, bool isEnabled = true)
      {
         DomainName = domainName;
         Expires = expires;
         IsEnabled = isEnabled;
      }

      /// <summary>
      /// Copies the three values from any IPortalDomain; domain must not be null.
      /// </summary>
      public PortalDomain(IPortalDomain domain)
      {
         DomainName = domain.DomainName;
         Expires = domain.Expires;
         IsEnabled = domain.IsEnabled;
      }
   }
}

/*
 * WCF data contract carrying a customer id, an authentication token and a contract version for a
 * portal authentication request.
 */
using System.Runtime.Serialization;

namespace braraVio.DataConnect.Model
{
   [DataContract]
   public class ConnectorAuthenticationRequest
   {
      [DataMember]
      public string AuthenticationToken { get; set; }

      [DataMember]
      public string ContractVersion { get; set; }

      [DataMember]
      public string CustomerId { get; set; }
   }
}

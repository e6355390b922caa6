/*
 * WCF data contract describing the outcome of a portal connection: result and reason codes plus
 * connector id, capabilities, domains, host address and culture. Capabilities and Domains are
 * typed as interfaces, so the KnownType and ServiceKnownType attributes name the concrete
 * PortalCapabilities and PortalDomain classes the serializer may meet in their place.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.ServiceModel;
using braraVio.Web.Public;

namespace braraVio.DataConnect.Model
{
   [DataContract]
   [KnownType(typeof(PortalCapabilities))]
   [KnownType(typeof(PortalDomain))]
   [ServiceKnownType(typeof(PortalCapabilities))]
   [ServiceKnownType(typeof(PortalDomain))]
   public class DataConnectResult : IDataConnectResult
   {
      [DataMember]
      public Guid ConnectorId { get; set; }

      [DataMember]
      public IPortalCapabilities Capabilities { get; set; }

      [DataMember]
      public DateTime ConnectedSince { get; set; }

      [DataMember]
      public string CurrentCultureName { get; set; }

      [DataMember]
      public IEnumerable<IPortalDomain> Domains { get; set; }

      [DataMember]
      public string HostAddress { get; set; }

      [DataMember]
      public ServiceConnectErrorCode ReasonCode { get; set; }

      [DataMember]
      public ServiceConnectResult ResultValue { get; set; }

      public DataConnectResult()
      {
      }

      /// <summary>
      /// Sets only the outcome; ConnectorId, Capabilities, Domains and the other members keep their
      /// defaults.
      /// </summary>
      public DataConnectResult(ServiceConnectResult result, ServiceConnectErrorCode reasonCode)
      {
         ReasonCode = reasonCode;
         ResultValue = result;
      }

      public DataConnectResult(ServiceConnectResult result, ServiceConnectErrorCode reasonCode,
                               IPortalCapabilities capabilities)
      {
         ReasonCode = reasonCode;
         ResultValue = result;
         Capabilities = capabilities;
      }

      /// <summary>
      /// Only the result and reason code appear in the text, e.g. "result=Success" followed by the
      /// code.
      /// </summary>
      public override string ToString()
      {
         return string.Format("DataConnectResult [result={0}|code={1}]",
                              ResultValue, ReasonCode);
      }
   }
}

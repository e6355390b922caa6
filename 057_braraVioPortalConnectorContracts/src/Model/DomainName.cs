/*
 * Data-contract class carrying one domain name for IDomainName.
 */
namespace braraVio.PortalConnector.Contracts.Model
{
    using System.Runtime.Serialization;

    [DataContract]
    public class DomainName : IDomainName
    {
        [DataMember]
        public string Name { get; set; }
    }
}

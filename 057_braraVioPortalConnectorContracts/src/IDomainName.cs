/*
 * Wraps a single domain name string behind a settable property.
 */
namespace braraVio.PortalConnector.Contracts
{
    public interface IDomainName
    {
        string Name { get; set; }
    }
}

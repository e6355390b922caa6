// The namespace braraVio.DataConnect.Contracts that PortalConnectorService imports; none of its types
// is used (106's contracts stand in braraVio.DataConnect and braraVio.DataConnect.Model).
namespace braraVio.DataConnect.Contracts
{
}

// The namespace braraVio.PortalConnector.Contracts.Constants that PoolInfoControl imports; none of its
// types is used, and no other part holds it.
namespace braraVio.PortalConnector.Contracts.Constants
{
}

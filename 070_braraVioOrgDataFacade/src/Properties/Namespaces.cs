// The namespaces braraVio.Common.Extensions.Core (OrgDataPersistedVariable, OrgDataShortAddress) and
// braraVio.OrgDataFacade.Public.Proxy (OrgDataPersistedVariable, OrgDataSessionInfo, RelationalFilter,
// SearchOptions) that this part imports; none of their types is used, and no other part holds them.
namespace braraVio.Common.Extensions.Core
{
}

namespace braraVio.OrgDataFacade.Public.Proxy
{
}

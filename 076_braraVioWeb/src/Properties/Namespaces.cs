// Namespaces that the site's files import and that hold none of the types they use:
// braraVio.OrgDataFacade.Public.Notification (Data/BraraVioWebSession.cs) and
// braraVio.Web.Administration.Contracts (Configuration/ProviderInstanceCollection.cs).
namespace braraVio.OrgDataFacade.Public.Notification
{
}

namespace braraVio.Web.Administration.Contracts
{
}

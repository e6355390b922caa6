// The namespace braraVio.Common.Interop that OrgDbPropertyInjector imports; its types live in
// 081 braraVio.Common.Interop.OrgDb, which this part does not need.
namespace braraVio.Common.Interop
{
}

// The namespace braraVio.Common.Interop that OrgDbManager imports; its types live in
// 081 braraVio.Common.Interop.OrgDb, which this part does not need.
namespace braraVio.Common.Interop
{
}

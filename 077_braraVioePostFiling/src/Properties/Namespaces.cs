// The namespaces braraVio.ePost.Auxiliary (with .Helpers, .Services and .Extensions) and
// braraVio.ePost.Filing.Services that this part's files import; none of their types is used, and
// no other part holds them.
namespace braraVio.ePost.Auxiliary
{
}

namespace braraVio.ePost.Auxiliary.Helpers
{
}

namespace braraVio.ePost.Auxiliary.Services
{
}

namespace braraVio.ePost.Auxiliary.Extensions
{
}

namespace braraVio.ePost.Filing.Services
{
}

// The namespace braraVio.Security.Shared.ComponentModel that MainViewModel imports; no type of it is used here.
namespace braraVio.Security.Shared.ComponentModel
{
}

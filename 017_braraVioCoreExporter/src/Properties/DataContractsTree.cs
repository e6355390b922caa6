// The namespace braraVio.Data.Contracts.Tree that ExporterBase imports; no type of it is used here.
namespace braraVio.Data.Contracts.Tree
{
}

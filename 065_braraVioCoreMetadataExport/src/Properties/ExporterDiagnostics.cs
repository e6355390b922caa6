// The namespace braraVio.Core.Exporter.Diagnostics that TableExporter imports; no type of it is used.
namespace braraVio.Core.Exporter.Diagnostics
{
}

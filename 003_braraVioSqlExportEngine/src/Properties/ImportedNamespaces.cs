// Namespaces that the engine's files import and use no type of: ExtensionMethods (OrgDbController),
// braraVio.Common.ComponentModel.Extensions and UniversalTypeConverter (ScriptedDocumentsExport, whose
// To<T>() comes from 078's braraVio.Common.Extensions.Data, as the project file imports it).
namespace braraVio.SqlExport.Engine.ExtensionMethods
{
}

namespace braraVio.Common.ComponentModel.Extensions
{
}

namespace UniversalTypeConverter
{
}

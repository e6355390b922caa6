using Autofac;
using braraVio.Common.ComponentModel;
using braraVio.Data.Shared;
using braraVio.Data.Shared.IO;
using braraVio.Metadata.Contracts;

namespace braraVio.SqlExport.Engine
{
    /// <summary>
    /// Creates the metadata context that an odbx file describes in its <c>/braraVio/data/metadataContext</c>
    /// element, as the security and licensing context factories do for theirs.
    /// </summary>
    public class MetadataContextFactory : ContextFactoryBase
    {
        /// <summary>
        /// Reads the connection string from the file and resolves the context that the program's
        /// container registers, in the given scope (else the current one); the context is assigned to
        /// the component factory when asked.
        /// </summary>
        public static IMetadataContext CreateFromFile(string odbxFilepath, ILifetimeScope scope = null, bool assignToFactory = true)
        {
            var connectionString = GetConnectionStringFromConfiguration(GetConfigurationFromFile(odbxFilepath).Root, OdbxFile.MetadataContextFullTag);
            var metadataContext = (scope ?? ComponentFactory.CurrentScope).Resolve<IMetadataContext>(new NamedParameter("connectionString", connectionString));
            if (assignToFactory)
                ComponentFactory.AssignService(metadataContext);
            return metadataContext;
        }
    }
}

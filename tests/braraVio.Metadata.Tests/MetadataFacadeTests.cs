/*
 * Writes a minimal, unencrypted odbx file in which the security and metadata contexts refer by
 * name to one entry of its connectionStrings. The test initializes the resolved facade from that
 * file. It expects the metadata context to get the connection string of that entry and
 * ComponentFactory to hand out both the facade and its context. Saving to another path then makes
 * that path current, and the copy still yields the same connection string for the metadata
 * context.
 */
using System;
using System.Configuration;
using System.IO;
using Autofac;
using braraVio.Common.ComponentModel;
using braraVio.Data.Shared;
using braraVio.Data.Shared.IO;
using braraVio.Metadata.Contracts;
using Xunit;

namespace braraVio.Metadata.Tests
{
    public sealed class MetadataFacadeTests : IDisposable
    {
        private const string CrmConnectionString = "Data Source=localhost;Initial Catalog=Crm";
        /// <summary>
        /// xUnit creates a new instance of the class for each test, so each test gets its own
        /// folder from the constructor, and Dispose deletes it with its contents.
        /// </summary>
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "facade-" + Guid.NewGuid().ToString("N"));

        public MetadataFacadeTests() => Directory.CreateDirectory(_folder);

        public void Dispose() => Directory.Delete(_folder, true);

        [Fact]
        public void InitializeFromFile_HandsOutTheMetadataContextOfTheOdbx_AndSavesItBack()
        {
            var path = Path.Combine(_folder, "crm.odbx");
            // Both contexts name the connection string "crm" rather than giving it literally, so
            // the assertions show that the facade resolves the name through connectionStrings.
            File.WriteAllText(path,
                "<?xml version=\"1.0\" encoding=\"utf-8\"?>" +
                "<braraVio><data>" +
                $"<connectionStrings><add name=\"crm\" connectionString=\"{CrmConnectionString}\" /></connectionStrings>" +
                "<securityContext provider=\"System.Data.SqlClient\" connectionString=\"crm\" />" +
                "<metadataContext provider=\"System.Data.SqlClient\" connectionString=\"crm\" />" +
                "</data></braraVio>");

            using (var facade = ComponentFactory.CurrentScope.Resolve<IMetadataFacade>())
            {
                Assert.False(facade.IsInitialized);
                facade.InitializeFromFile(path);

                Assert.Equal(path, facade.CurrentFilepath);
                Assert.False(facade.FileIsEncrypted);
                Assert.Equal(CrmConnectionString, facade.MetadataContext.ConnectionString);
                // After initialization, the facade's context and the facade itself are the
                // instances ComponentFactory returns for their interfaces.
                Assert.Same(facade.MetadataContext, ComponentFactory.GetService<IMetadataContext>());
                Assert.Same(facade, ComponentFactory.GetService<IMetadataFacade>());
                // The file has no licensing context entry, and reading LicensingContext throws
                // ConfigurationErrorsException.
                Assert.Throws<ConfigurationErrorsException>(() => facade.LicensingContext);

                var copy = Path.Combine(_folder, "copy.odbx");
                facade.SaveConfiguration(copy, encrypt: false);
                Assert.Equal(copy, facade.CurrentFilepath);
                // Reads the copy through ContextFactoryBase and looks up the metadata context by
                // its full tag, so however the string is written in the copy, it resolves to the
                // original connection string.
                Assert.Equal(CrmConnectionString, ContextFactoryBase.GetConnectionStringFromConfiguration(
                    ContextFactoryBase.GetConfigurationFromFile(copy).Root, OdbxFile.MetadataContextFullTag));
            }
        }
    }
}

/*
 * Resolves the metadata contexts from a lifetime scope of ComponentFactory.CurrentScope and passes
 * the connection string as a typed string parameter. The tests check that the string reaches the
 * context and that the context's own Scope holds one cache in which the tenant list is registered.
 * They also check that each context writes its settings as an XML element with the connection
 * string and, for the shared context, its provider.
 */
using System.Collections.Generic;
using Autofac;
using braraVio.Common.Cache;
using braraVio.Common.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;
using Xunit;

namespace braraVio.Metadata.Tests
{
    /// <summary>
    /// The contexts come out of 078's container, which loads the modules listed in this project's app.config.
    /// Only creation and wiring run: no context is asked anything that needs SQL Server.
    /// </summary>
    public class ContainerTests
    {
        private const string ConnectionString = "Data Source=localhost;Initial Catalog=braraVioCRM;Integrated Security=True";

        [Fact]
        public void MetadataContext_IsResolvedWithTheConnectionStringHandedIn()
        {
            // The scope is begun per test and disposed at its end, so instances resolved here are
            // not left in the current scope.
            using (var scope = ComponentFactory.CurrentScope.BeginLifetimeScope())
            {
                var context = scope.Resolve<IMetadataContext>(new TypedParameter(typeof(string), ConnectionString));

                var metadata = Assert.IsType<MetadataContext>(context);
                Assert.Equal(ConnectionString, metadata.ConnectionString);
                // The legacy interface, resolved with the same parameter, also yields a
                // MetadataContext, so both interfaces map to that type.
                Assert.IsType<MetadataContext>(scope.Resolve<ILegacyMetadataContext>(new TypedParameter(typeof(string), ConnectionString)));

                // Opening its own scope registers the caches the context works with.
                var cache = metadata.Scope.Resolve<IBraraVioCache>();
                Assert.True(cache.IsRegistered(typeof(IEnumerable<ITenant>)));
                // Resolving the cache a second time returns the same instance, so the context's
                // scope holds one cache.
                Assert.Same(cache, metadata.Scope.Resolve<IBraraVioCache>());

                // The element is named metadataContext and carries the connection string that was
                // handed in as its connectionString attribute.
                var element = metadata.CreateContextElement();
                Assert.Equal("metadataContext", element.Name.LocalName);
                Assert.Equal(ConnectionString, (string)element.Attribute("connectionString"));
            }
        }

        [Fact]
        public void SharedMetadataContext_IsResolvedWithTheConnectionStringHandedIn()
        {
            using (var scope = ComponentFactory.CurrentScope.BeginLifetimeScope())
            {
                var context = scope.Resolve<SharedMetadataContext>(new TypedParameter(typeof(string), ConnectionString));

                Assert.Equal(ConnectionString, context.ConnectionString);
                // Provider reports the class name of SharedMetadataContext, and the element
                // written by CreateContextElement repeats it in its provider attribute.
                Assert.Equal(nameof(SharedMetadataContext), context.Provider);
                var element = context.CreateContextElement();
                Assert.Equal(ConnectionString, (string)element.Attribute("connectionString"));
                Assert.Equal(nameof(SharedMetadataContext), (string)element.Attribute("provider"));
            }
        }
    }
}

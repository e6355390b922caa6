/*
 * Builds an IOrgDataProvider for a server version, accepting only "6" and "7", which both resolve
 * a local provider from the service's Autofac container. Any other version throws
 * BraraVioDataException.
 */
using System;
using Autofac;
using braraVio.Common.Diagnostics;
using braraVio.OrgDataFacade.Public;
using braraVio.OrgDataFacade.Public.Diagnostics;

namespace braraVio.PortalConnector.Service.Model
{
    public class ProviderFactory
    {
        private static readonly log4net.ILog _logger = LoggerExtensions.Logger(typeof(ProviderFactory));

        public static IOrgDataProvider CreateProvider(string providerName, string connectionString, string serverVersion)
        {
            // Version strings are compared lower-cased.
            switch (serverVersion.ToLowerInvariant())
            {
                case "6":
                case "7":
                    return CreateLocalOrgDbInstance(providerName, connectionString);
                default:
                    throw new BraraVioDataException($"UNKNOWN server version: {serverVersion}!");
            }
        }

        private static IOrgDataProvider CreateLocalOrgDbInstance(string providerName, string path)
        {
            _logger.Debug("Connecting to local provider '{0}'.", path);

            // Each provider gets its own child lifetime scope, which is also passed to it as its
            // "container" argument.
            var scope = PortalConnectorService.IoCContainer.BeginLifetimeScope();
            var provider = scope.Resolve<IOrgDataProvider>(new NamedParameter("container", scope),
                                                           new NamedParameter("odbPath", path));
            provider.Name = providerName;
            // The path given as connection string is stored unchanged on the provider.
            provider.ConnectionString = path;
            return provider;
        }
    }
}

using Autofac;
using braraVio.Common.Diagnostics;
using braraVio.OrgDataFacade.Public;

namespace braraVio.Web.Provider
{
    /// <summary>
    /// Makes the data provider (088's IOrgDataProvider, registered in web.config's autofac
    /// section) of a local OrgDb database file.
    /// </summary>
    public class ProviderFactory
    {
        private static readonly log4net.ILog _logger = LoggerExtensions.Logger(typeof(ProviderFactory));

        private readonly ILifetimeScope _scope;

        public ProviderFactory(ILifetimeScope scope)
        {
            _scope = scope;
        }

        public IOrgDataProvider CreateProvider(string providerName, string odbPath)
        {
            _logger.Debug("Connecting to local provider '{0}' ({1}).", providerName, odbPath);

            // Each provider works in its own lifetime scope, handed to it as "container".
            var scope = _scope.BeginLifetimeScope();
            var provider = scope.Resolve<IOrgDataProvider>(new NamedParameter("container", scope), new NamedParameter("odbPath", odbPath));
            provider.Name = providerName;
            provider.ConnectionString = odbPath;
            return provider;
        }
    }
}

using System;
using System.Xml.XPath;
using Autofac;
using braraVio.Common.ComponentModel;
using braraVio.Data.Shared;
using braraVio.Data.Shared.IO;
using braraVio.Security.Contracts;

namespace braraVio.Security.Shared
{
    /// <summary>
    /// Creates the security context that an odbx file describes in its
    /// <c>/braraVio/data/securityContext</c> element (connectionString, optional authConnectionString).
    /// </summary>
    public class SecurityContextFactory : ContextFactoryBase
    {
        /// <summary>
        /// Reads the connection strings from the file and resolves the context in the given scope
        /// (else a new child of the global scope), which the context then owns and disposes.
        /// </summary>
        public static ISecurityContext CreateFromFile(string odbxFilepath, ILifetimeScope scope = null, bool assignToFactory = true)
        {
            var configuration = GetConfigurationFromFile(odbxFilepath).Root;
            var connectionString = GetConnectionStringFromConfiguration(configuration, OdbxFile.SecurityContextFullTag);
            var authenticationConnectionString = configuration.XPathSelectElement(OdbxFile.SecurityContextFullTag)
                ?.Attribute(OdbxFile.AuthConnectionStringTag)?.Value ?? connectionString;

            scope ??= ComponentFactory.CurrentScope.BeginLifetimeScope();
            var securityContext = scope.Resolve<ISecurityContext>(
                new NamedParameter("connectionString", connectionString),
                new NamedParameter("authenticationConnectionString", authenticationConnectionString));
            if (securityContext is SecurityContext context)
            {
                var ownScope = context.Scope;
                context.Scope = scope;
                ownScope.Dispose();
            }

            if (assignToFactory)
                ComponentFactory.AssignService(securityContext);
            return securityContext;
        }
    }
}

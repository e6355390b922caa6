/*
 * Builds the application's Autofac container once at startup. It registers web abstractions, a
 * named WCF service host, application services, open generic collections and every MVC controller
 * in the web assembly, then adds components read from configuration. The built container is kept
 * in a static property and installed as MVC's dependency resolver. The extension methods resolve
 * services from the current request's scope with extra parameters.
 */
namespace braraVio.Web.ComponentModel
{
    using System;
    using System.Collections.Generic;
    using System.Reflection;
    using System.ServiceModel;
    using System.Web.Mvc;
    using Administration;
    using Autofac;
    using Autofac.Configuration;
    using Autofac.Core;
    using Autofac.Integration.Mvc;
    using Autofac.Integration.Wcf;
    using Common.Cache;
    using Common.Diagnostics;
    using Data;
    using Models;
    using Provider;
    using Public;

    public class IoCConfig
    {
        public static IContainer Container { get; private set; }

        public static IContainer RegisterDependencies()
        {
            var builder = new ContainerBuilder();

            try
            {
                builder.RegisterModule<AutofacWebTypesModule>();
                // Register the WCF services we're going to host using Autofac.
                builder.RegisterType<SupportService>();
                // One ServiceHost shared under the name "SupportServiceHost"; UseWcfSafeRelease
                // makes Autofac release it through the WCF-aware disposal path.
                builder.Register(c => new ServiceHost(typeof(SupportService))).Named<ServiceHost>("SupportServiceHost").SingleInstance().UseWcfSafeRelease();
                // Register services
                builder.RegisterType<OrgDataWebContext>().As<IOrgDataWebContext>().WithParameter(new PositionalParameter(0, "OrgDataWebContext"));
                builder.RegisterType<OrgDataDeviceCaps>().As<IOrgDataDeviceCaps>();
                // ProviderPool and BraraVioCache are single shared instances. Types registered
                // without a lifetime get a new instance on each resolve.
                builder.RegisterType<ProviderPool>().As<IProviderPool>().SingleInstance();
                builder.RegisterType<ProviderPoolItem>().As<IProviderPoolItem>();
                builder.RegisterType<ProviderFactory>();
                builder.RegisterType<ProviderAdapter>().As<IProviderAdapter>();
                builder.RegisterType<BraraVioCache>().As<IBraraVioCache>().SingleInstance();
                builder.RegisterType<BraraVioWebSession>().As<IBraraVioWebSession>();
                builder.RegisterType<UserAgentModel>().As<IUserAgentModel>();
                builder.RegisterType<AjaxQueryResult>().As<IAjaxQueryResult>();

                // Open generics let any IList<T> or IDictionary<K,V> dependency be met with a new
                // List<T> or Dictionary<K,V>.
                builder.RegisterGeneric(typeof(List<>)).As(typeof(IList<>));
                builder.RegisterGeneric(typeof(Dictionary<,>)).As(typeof(IDictionary<,>));
                // Each controller lives for one HTTP request and is released when that request's
                // scope ends.
                builder.RegisterControllers(typeof(WebApiApplication).Assembly).InstancePerRequest();
                // The configuration module is registered last; in Autofac the last registration of
                // a service becomes the default, so configured components can replace those above.
                builder.RegisterModule(new ConfigurationSettingsReader());

                Container = builder.Build();

                // From here on, MVC resolves controllers and services through this container.
                DependencyResolver.SetResolver(new AutofacDependencyResolver(Container));

                return Container;
            }
            catch(Exception ex)
            {
                // The error is logged and rethrown so startup still fails, and Container keeps
                // whatever value it had before.
                typeof(IoCConfig).Logger().Error(ex);
                throw;
            }
        }
    }

    public static class AutofacDependencyResolverExtensions
    {
        public static object GetService(this AutofacDependencyResolver resolver, Type serviceType, IEnumerable<Parameter> parameters)
        {
            // Resolves from the current request's scope and returns null when the service is not
            // registered.
            return resolver.RequestLifetimeScope.ResolveOptional(serviceType, parameters);
        }

        public static T GetService<T>(this AutofacDependencyResolver resolver, IEnumerable<Parameter> parameters)
        {
            // For an unregistered value type T, unboxing the null result throws
            // NullReferenceException.
            return (T) resolver.RequestLifetimeScope.ResolveOptional(typeof (T), parameters);
        }
    }
}

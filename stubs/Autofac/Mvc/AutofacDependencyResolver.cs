// Stand-in for Autofac.Mvc5's AutofacDependencyResolver (not served): MVC's dependency resolver over
// an Autofac container. Each web request gets its own lifetime scope, tagged as the request scope
// (what InstancePerRequest registrations live in), kept in the request's items and disposed at the
// request's end by RequestLifetimeHttpModule.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.Mvc;
using Autofac.Core.Lifetime;

namespace Autofac.Integration.Mvc
{
    public class AutofacDependencyResolver : IDependencyResolver
    {
        private static readonly object _scopeKey = typeof(AutofacDependencyResolver);

        public AutofacDependencyResolver(ILifetimeScope container)
        {
            ApplicationContainer = container ?? throw new ArgumentNullException(nameof(container));
        }

        public ILifetimeScope ApplicationContainer { get; }

        /// <summary>
        /// The current request's scope, begun on first use; there is none outside a request.
        /// </summary>
        public ILifetimeScope RequestLifetimeScope
        {
            get
            {
                var context = HttpContext.Current ?? throw new InvalidOperationException("No HTTP request: the request lifetime scope needs HttpContext.Current.");
                if (!(context.Items[_scopeKey] is ILifetimeScope scope))
                {
                    scope = ApplicationContainer.BeginLifetimeScope(MatchingScopeLifetimeTags.RequestLifetimeScopeTag);
                    context.Items[_scopeKey] = scope;
                }
                return scope;
            }
        }

        public object GetService(Type serviceType) => RequestLifetimeScope.ResolveOptional(serviceType);

        public IEnumerable<object> GetServices(Type serviceType) =>
            ((IEnumerable<object>)RequestLifetimeScope.Resolve(typeof(IEnumerable<>).MakeGenericType(serviceType))).ToList();

        internal static void EndRequest(HttpContext context)
        {
            if (context?.Items[_scopeKey] is ILifetimeScope scope)
            {
                context.Items.Remove(_scopeKey);
                scope.Dispose();
            }
        }
    }

    /// <summary>
    /// Disposes the request's lifetime scope when the request ends (named in web.config's modules).
    /// </summary>
    public class RequestLifetimeHttpModule : IHttpModule
    {
        public void Init(HttpApplication context) => context.EndRequest += (sender, e) => AutofacDependencyResolver.EndRequest(((HttpApplication)sender).Context);

        public void Dispose()
        {
        }
    }
}

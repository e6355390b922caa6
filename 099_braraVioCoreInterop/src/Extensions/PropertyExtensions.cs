using System;
using Autofac;
using braraVio.Data.Contracts.Entity;
using braraVio.Interop.DbServer;

namespace braraVio.Core.Interop.Extensions
{
    public static class PropertyExtensions
    {
        /// <summary>
        /// The property of the new data model (the IDataProperty that the scope registers) with the
        /// name and value of an OrgDb property.
        /// </summary>
        public static IDataProperty AsDataProperty(this Property property, ILifetimeScope scope) =>
            scope.Resolve<IDataProperty>(new TypedParameter(typeof(Guid), Guid.Empty),
                new TypedParameter(typeof(string), property.Name), new TypedParameter(typeof(object), property.Value));
    }
}

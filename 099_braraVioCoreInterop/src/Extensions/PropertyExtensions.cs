using System;
using Autofac;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Interop.DbServer;

namespace braraVio.Core.Interop.Extensions
{
    public static class PropertyExtensions
    {
        /// <summary>
        /// The property of the new data model with the name and value of an OrgDb property: 058's
        /// DataProperty, the type that 065's exporters cast it to (the IDataProperty of the program's
        /// container, 051's entity, has no constructor for a name and a value).
        /// </summary>
        public static IDataProperty AsDataProperty(this Property property, ILifetimeScope scope) =>
            new DataProperty(Guid.Empty, property.Name, property.Value);
    }
}

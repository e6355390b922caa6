/*
 * Turns interop users and permissions into security contract objects, resolving users through
 * Autofac and constructing permissions directly.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Text;
using braraVio.Core.Interop.Extensions;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Interop.DbServer;

using Autofac;
using braraVio.Common.ComponentModel;
using braraVio.Security.Contracts;
using braraVio.Security.Data;

namespace braraVio.Core.MetadataExport.DataExtensions
{
    [SuppressMessage("Microsoft.Design", "CA1062",
        Justification = "Extension method for system class: invalid usage catched by the system class itself.")]
    public static class SecurityExtensions
    {
        /// <summary>
        /// Without a scope argument, the security context's scope is used. Oid must be a valid Guid
        /// string or Guid.Parse throws FormatException. The user is resolved with that Guid, the
        /// name and isBuiltIn as typed parameters.
        /// </summary>
        public static IUser FromKeyStorage(this braraVio.Interop.DbServer.User ksUser, ILifetimeScope scope = null, bool isBuiltIn = false, bool hasAcl = false)
        {
            scope = scope ?? ComponentFactory.GetService<ISecurityContext>().Scope;
            return scope.Resolve<IUser>(new TypedParameter(typeof(Guid), Guid.Parse(ksUser.Oid)), new TypedParameter(typeof(string), ksUser.Name),
                new TypedParameter(typeof(bool), isBuiltIn));
        }

        /// <summary>
        /// Permissions are built directly, keyed by the interop object id.
        /// </summary>
        public static IPermission FromKeyStorage(this braraVio.Interop.DbServer.Permission ksPermission, bool isBuiltIn = false)
        {
            return new braraVio.Security.Data.Permission(ksPermission.ObjectId(), ksPermission.Name, isBuiltIn);
        }
    }
}

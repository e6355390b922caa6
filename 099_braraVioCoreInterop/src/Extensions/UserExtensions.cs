using System;
using Autofac;
using braraVio.Common.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Interop.DbServer;

namespace braraVio.Core.Interop.Extensions
{
    public static class UserExtensions
    {
        /// <summary>
        /// The user of the new data model for an OrgDb user: the IUser that the program's container
        /// registers, made from the user's oid and name.
        /// </summary>
        public static IUser ToNetUser(this User user) =>
            ComponentFactory.CurrentScope.Resolve<IUser>(new TypedParameter(typeof(Guid), Guid.Parse(user.Oid)),
                new TypedParameter(typeof(string), user.Name), new TypedParameter(typeof(bool), false));
    }
}

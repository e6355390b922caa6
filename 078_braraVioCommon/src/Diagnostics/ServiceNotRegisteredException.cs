/*
 * A BraraVioException for a service lookup that found no registration. Both constructors format
 * the resource message with the service name and store that name in ServiceName.
 */
using System;

using braraVio.Common.Properties;

namespace braraVio.Common.Diagnostics
{
    public class ServiceNotRegisteredException : BraraVioException
    {
        #region Properties

        public string ServiceName { get; set; }

        #endregion

        public ServiceNotRegisteredException(string serviceName) : base(
            string.Format(Resources.Exception_ServiceNotRegistered, serviceName))
        {
            ServiceName = serviceName;
        }

        /// <summary>
        /// The Type overload uses the type's full name. A null type throws NullReferenceException
        /// while the base message is being built.
        /// </summary>
        public ServiceNotRegisteredException(Type service) : base(
            string.Format(Resources.Exception_ServiceNotRegistered, service.FullName))
        {
            ServiceName = service.FullName;
        }
    }
}

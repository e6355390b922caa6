/*
 * Reports a property name that could not be found, optionally with the type that was searched, and
 * formats a resource message for each case.
 */
using System;
using System.Runtime.InteropServices;

namespace braraVio.Data.Contracts.Diagnostics
{
    /// <summary>
    /// Exception thrown when a property cannot be found in a <see cref="IDataEntityBase"/>.
    /// </summary>
    [Serializable]
    [ComVisible(true)]
    public class PropertyNotFoundException: OrgDataException
    {
        public Type Type { get; }
        public string PropertyName { get; }

        /// <summary>
        /// Type stays null with this constructor.
        /// </summary>
        public PropertyNotFoundException(string propertyName) : base(message: string.Format(format: Properties.Resources.Exception_PropertyNotFound, arg0: propertyName))
        {
            PropertyName = propertyName;
        }

        /// <summary>
        /// type.FullName is read while the message is built, so a null type throws
        /// NullReferenceException before the constructor body runs.
        /// </summary>
        public PropertyNotFoundException(Type type, string propertyName) : base(message: string.Format(
        format: Properties.Resources.Exception_PropertyNotFoundOnType, arg0: propertyName, arg1: type.FullName)) 
        {
            Type = type;
            PropertyName = propertyName;
        }
    }
}

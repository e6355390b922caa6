using System;
using System.Runtime.InteropServices;

namespace braraVio.Data.Public.Diagnostics
{
    /// <summary>
    /// Occures if a property with the supplied name cannot be found.
    /// </summary>
    [Serializable]
    [ComVisible(true)]
    public class PropertyNotFoundException : OrgDataException
    {
        /// <summary>
        /// the type on which the property was not found.
        /// </summary>
        public Type Type { get; }

        public string PropertyName { get; }

        /// <summary>
        /// Type stays null with this overload. Only PropertyName is known.
        /// </summary>
        public PropertyNotFoundException(string propertyName) :
            base(String.Format(Properties.Resources.Exception_PropertyNotFound, propertyName))
        {
            PropertyName = propertyName;
        }

        /// <summary>
        /// The format receives the property name first and the type's full name second. A null type
        /// fails on FullName.
        /// </summary>
        public PropertyNotFoundException(Type type, string propertyName) :
            base(string.Format(Properties.Resources.Exception_PropertyNotFoundOnType, propertyName, type.FullName))
        {
            Type = type;
            PropertyName = propertyName;
        }
    }
}

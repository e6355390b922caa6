using System;

namespace braraVio.Components.HTMLEMails.Setting.Annotations
{
    /// <summary>
    /// Indicates that the function argument should be string literal and match one
    /// of the parameters of the caller function. For example, <see cref="T:ArgumentNullException"/> has such parameter.
    /// </summary>
    [AttributeUsage(AttributeTargets.Parameter)]
    public sealed class InvokerParameterNameAttribute : Attribute
    {
        /// <summary>
        /// Marker attribute with no behaviour; it only carries metadata for analysis tools.
        /// </summary>
        public InvokerParameterNameAttribute()
        {
        }
    }
}

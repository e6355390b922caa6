using System;
using TB.ComponentModel;

namespace SELREREX.ComponentModel
{
    /// <summary>
    /// The value conversion that this part imports from SELREREX.ComponentModel, handed on to UniversalTypeConverter.
    /// </summary>
    public static class ConversionExtensions
    {
        public static T To<T>(this object value) => value.ConvertTo<T>();
    }
}

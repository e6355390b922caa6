/*
 * Pairs a PropertyType with its matching .NET Type; both are settable.
 */
using System;

namespace braraVio.Data.Contracts.ComponentModel
{
    public struct PropertyDescriptor
    {
        public PropertyType PropertyType { get; set; }
        public Type SystemType 
        { 
            get; set; 
        }
    }
}

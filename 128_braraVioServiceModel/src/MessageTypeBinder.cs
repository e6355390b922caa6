using Newtonsoft.Json;
using Newtonsoft.Json.Serialization;
using System;
using System.Linq;

namespace braraVio.ServiceModel
{
    /// <summary>Resolves the type names of received JSON only to types that the product's messages carry.</summary>
    internal sealed class MessageTypeBinder : DefaultSerializationBinder
    {
        /// <summary>Shared, so the base class's cache of resolved names lasts.</summary>
        public static readonly MessageTypeBinder Instance = new MessageTypeBinder();

        public override Type BindToType(string assemblyName, string typeName)
        {
            var type = base.BindToType(assemblyName, typeName);

            if (IsAllowed(type))
            {
                return type;
            }

            throw new JsonSerializationException($"Type '{typeName}, {assemblyName}' is not allowed!");
        }

        private static bool IsAllowed(Type type)
        {
            // An array counts as its element type, a generic type only if its arguments are allowed
            // too. Example: List<string> is checked as List<> and string.
            if (type.IsArray)
            {
                return IsAllowed(type.GetElementType());
            }

            if (type.IsGenericType && !type.GetGenericArguments().All(IsAllowed))
            {
                return false;
            }

            // Allowed are the product's own types (assemblies braraVio.*), the generic collections
            // of System.Collections.Generic, primitives, enums, string, decimal, DateTime and Guid.
            return type.Assembly.GetName().Name.StartsWith("braraVio.", StringComparison.Ordinal) ||
                (type.IsGenericType && type.Namespace == "System.Collections.Generic") ||
                type.IsPrimitive || type.IsEnum || type == typeof(string) || type == typeof(decimal) ||
                type == typeof(DateTime) || type == typeof(Guid);
        }
    }
}

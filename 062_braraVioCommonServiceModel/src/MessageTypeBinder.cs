using Newtonsoft.Json;
using Newtonsoft.Json.Serialization;
using System;
using System.Linq;

namespace braraVio.Common.ServiceModel
{
    /// <summary>Resolves the type names of received JSON and binary data only to types that the product's messages carry.</summary>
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
            // of System.Collections.Generic and System.Collections.ObjectModel, primitives, enums, string,
            // decimal, DateTime and Guid. Binary data also carries object (List<object>), Version, the
            // string comparers of dictionaries, CultureInfo with its parts, and Type and DBNull values
            // (as UnitySerializationHolder).
            return type.Assembly.GetName().Name.StartsWith("braraVio.", StringComparison.Ordinal) ||
                (type.IsGenericType && (type.Namespace == "System.Collections.Generic" || type.Namespace == "System.Collections.ObjectModel")) ||
                type.IsPrimitive || type.IsEnum || type == typeof(string) || type == typeof(decimal) ||
                type == typeof(DateTime) || type == typeof(Guid) || type == typeof(object) ||
                type == typeof(Version) || typeof(StringComparer).IsAssignableFrom(type) ||
                (type.Assembly == typeof(object).Assembly && type.Namespace == "System.Globalization") ||
                type.FullName == "System.UnitySerializationHolder";
        }
    }
}

/*
 * Translates between the PropertyType enum and .NET types, once as a TypeConverter and again
 * through two static helpers that repeat the same tables. Enum to type is a fixed switch; type to
 * enum matches the lowercased Type.Name, so namespaces are ignored and anything unmatched becomes
 * Nothing. The mapping is not one-to-one: Long yields int, Document and Nothing both yield object,
 * and every listed integer width yields Long.
 */
using System;
using System.ComponentModel;
using System.Globalization;

namespace braraVio.Data.Contracts.ComponentModel
{
    /// <summary>
    /// ConvertFrom turns a PropertyType into a Type and ConvertTo turns a Type into a PropertyType;
    /// context, culture and destinationType are not consulted.
    /// </summary>
    public class PropertyTypeToSystemTypeConverter : TypeConverter
    {
        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            // Anything that is not a PropertyType, null included, is returned unchanged rather
            // than rejected.
            if (!(value is PropertyType)) return value;
            // Switches on the value, not on Enum.GetName: the alias members share these values.
            switch ((PropertyType)value)
            {
                case PropertyType.Boolean:
                    return typeof(bool);
            case PropertyType.Date:
                    return typeof(DateTime);
            case PropertyType.Decimal:
                    return typeof(decimal);
            case PropertyType.Double:
                    return typeof(double);
            // Long gives typeof(int), so typeof(long) converts to Long but Long converts back to
            // int.
            case PropertyType.Long:
                    return typeof(int);
            case PropertyType.Document:
                    return typeof(object);
            // Nothing also gives object, and object converts to Document, so Nothing does not
            // survive a round trip.
            case PropertyType.Nothing:
                    return typeof(object);
            case PropertyType.String:
                    return typeof(string);
            // A value with no listed member, such as an integer cast to PropertyType, throws
            // InvalidCastException.
            default:
                    throw new InvalidCastException();
            }
        }
        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            var type = value as Type;
            // A value that is not a Type, null included, passes through unchanged.
            if (type == null) return value;
            // Only the simple name counts: typeof(long).Name is Int64, lowered to int64, so it
            // reaches Long; int? has the Name Nullable`1 and falls to Nothing.
            switch (type.Name.ToLowerInvariant())
            {
                case "int":
                    return PropertyType.Long;
                case "uint":
                    return PropertyType.Long;
                case "int16":
                    return PropertyType.Long;
                case "int32":
                    return PropertyType.Long;
                case "int64":
                    return PropertyType.Long;
                case "uint16":
                    return PropertyType.Long;
                case "uint32":
                    return PropertyType.Long;
                case "uint64":
                    return PropertyType.Long;
                case "float":
                    return PropertyType.Double;
                case "double":
                    return PropertyType.Double;
                case "datetime":
                    return PropertyType.Date;
                // Boolean is the Name of System.Boolean, the type behind bool.
                case "boolean":
                    return PropertyType.Boolean;
                case "object":
                    return PropertyType.Document;
                case "string":
                    return PropertyType.String;
                case "decimal":
                    return PropertyType.Decimal;
                // Any unlisted type becomes Nothing instead of throwing.
                default:
                    return PropertyType.Nothing;
            }
        }

        /// <summary>
        /// Repeats ConvertTo's table, so a change to one belongs in the other; a null type throws
        /// NullReferenceException when Name is read.
        /// </summary>
        public static PropertyType ConvertToPropertyType(Type type)
        {
            switch (type.Name.ToLowerInvariant())
            {
                case "int":
                    return PropertyType.Long;
                case "uint":
                    return PropertyType.Long;
                case "int16":
                    return PropertyType.Long;
                case "int32":
                    return PropertyType.Long;
                case "int64":
                    return PropertyType.Long;
                case "uint16":
                    return PropertyType.Long;
                case "uint32":
                    return PropertyType.Long;
                case "uint64":
                    return PropertyType.Long;
                case "float":
                    return PropertyType.Double;
                case "double":
                    return PropertyType.Double;
                case "datetime":
                    return PropertyType.Date;
                case "boolean":
                    return PropertyType.Boolean;
                case "object":
                    return PropertyType.Document;
                case "string":
                    return PropertyType.String;
                case "decimal":
                    return PropertyType.Decimal;
                default:
                    return PropertyType.Nothing;
            }
        }
        /// <summary>
        /// Repeats ConvertFrom's table for callers that hold a PropertyType; unlisted values throw
        /// InvalidCastException here too.
        /// </summary>
        public static Type ConvertToSystemType(PropertyType type)
        {
            switch (type)
            {
                case PropertyType.Boolean:
                    return typeof(bool);
                case PropertyType.Date:
                    return typeof(DateTime);
                case PropertyType.Decimal:
                    return typeof(decimal);
                case PropertyType.Double:
                    return typeof(double);
                case PropertyType.Long:
                    return typeof(int);
                case PropertyType.Document:
                    return typeof(object);
                case PropertyType.Nothing:
                    return typeof(object);
                case PropertyType.String:
                    return typeof(string);
                default:
                    throw new InvalidCastException();
            }
        }

    }
}

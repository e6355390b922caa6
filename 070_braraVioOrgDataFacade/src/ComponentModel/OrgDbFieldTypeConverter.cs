/*
 * Converts field types between OrgDbFieldTypes and OrgDbFieldTypesEnum through the TypeConverter
 * API. ConvertTo maps OrgDbFieldTypes to the enum and ConvertFrom maps back. The six members pair
 * one-to-one, with String matching ORGDB_FIELDTYPE_BSTR. Every other input, null included, ends in
 * an InvalidCastException rather than a fallback value.
 */
using System;
using System.ComponentModel;
using braraVio.Interop.DbServer;
using braraVio.OrgDataFacade.Public.ComponentModel;

namespace braraVio.OrgDataFacade.ComponentModel
{
	public class OrgDbFieldTypeConverter : TypeConverter
	{
		#region Overrides of TypeConverter

		/// <summary>
		/// Reports only the enum as a source type, matching ConvertFrom. A caller that asks with
		/// OrgDbFieldTypes as the source type gets false.
		/// </summary>
		public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
		{
			return sourceType == typeof(OrgDbFieldTypesEnum);
		}

		public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
		{
			return destinationType == typeof(OrgDbFieldTypesEnum);
		}

		public override object ConvertTo(ITypeDescriptorContext context,
		                                 System.Globalization.CultureInfo culture,
		                                 object value,
		                                 Type destinationType)
		{
			// Null is rejected before any type test, so value.GetType() in the error branch below
			// never sees null.
			if (value == null)
			{
				throw new InvalidCastException($"Value to be converted MUST NOT be null!");
			}
			else
			{
				// The value's type and the destination must both match. Asking for string as the
				// destination throws even for a valid OrgDbFieldTypes value.
				if ((value is OrgDbFieldTypes)
				    && (destinationType == typeof(OrgDbFieldTypesEnum)))
				{
					switch ((OrgDbFieldTypes) value)
					{
						case OrgDbFieldTypes.Bool:
							return OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_BOOL;
						case OrgDbFieldTypes.Date:
							return OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_DATE;
						case OrgDbFieldTypes.Document:
							return OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_DOCUMENT;
						case OrgDbFieldTypes.Double:
							return OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_DOUBLE;
						case OrgDbFieldTypes.Long:
							return OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_LONG;
						case OrgDbFieldTypes.String:
							return OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_BSTR;
						// Reached by values outside the six named members, such as an unnamed
						// integer cast to OrgDbFieldTypes.
						default:
							throw new InvalidCastException($"Unknown value '{value}' in conversion!");
					}
				}
				else
				{
					throw new InvalidCastException(
						$"'{value.GetType().FullName}' cannot be converted to '{destinationType.FullName}'!");
				}
			}
		}
		
		public override object ConvertFrom(ITypeDescriptorContext context,
		                                   System.Globalization.CultureInfo culture,
		                                   object value)
		{
			if (value == null)
			{
				throw new InvalidCastException($"Value to be converted MUST NOT be null!");
			}
			else
			{
				// No destination is checked here. On success the result is always an
				// OrgDbFieldTypes value.
				if (value is OrgDbFieldTypesEnum)
				{
					switch ((OrgDbFieldTypesEnum) value)
					{
						case OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_BOOL:
							return OrgDbFieldTypes.Bool;
						case OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_BSTR:
							return OrgDbFieldTypes.String;
						case OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_DATE:
							return OrgDbFieldTypes.Date;
						case OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_DOCUMENT:
							return OrgDbFieldTypes.Document;
						case OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_DOUBLE:
							return OrgDbFieldTypes.Double;
						case OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_LONG:
							return OrgDbFieldTypes.Long;
						// As in ConvertTo, this catches enum values outside the six listed.
						default:
							throw new InvalidCastException($"Unknown value '{value}' in conversion!");
					}
				}
				else
				{
					throw new InvalidCastException(
						$"'{value.GetType().FullName}' cannot be converted to '{typeof(OrgDbFieldTypes).FullName}'!");
				}
			}
		}
		#endregion //Overrides of TypeConverter
	}
}

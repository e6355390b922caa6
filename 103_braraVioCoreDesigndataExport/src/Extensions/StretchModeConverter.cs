/*
 * Converts the legacy stretch mode enum to the design StretchMode, in one direction only.
 * ConvertFrom accepts just the exact legacy enum type and delegates to the static ToStretchMode,
 * which callers can also use directly.
 */
using System;
using System.ComponentModel;
using System.Globalization;

using braraVio.Common;
using braraVio.Design.Contracts.ComponentModel;

using OrgDataInterop = braraVio.Interop.Data;

namespace braraVio.Core.DesigndataExport.Extensions
{
    public class StretchModeConverter : TypeConverter
    {
        public override Boolean CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            return sourceType == typeof(OrgDataInterop.OrgDataStretchModeEnum);
        }

        public override Boolean CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            return destinationType == typeof(StretchMode);
        }

        public override Object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, Object value)
        {
            Guard.ArgumentNotNull(value, "value");

            // The check uses the value's runtime type, so a boxed int holding a valid stretch
            // value is still rejected with InvalidCastException.
            if (!this.CanConvertFrom(context, value.GetType()))
            {
                throw new InvalidCastException();
            }
            return ToStretchMode((OrgDataInterop.OrgDataStretchModeEnum)value);
        }

        public static StretchMode ToStretchMode(OrgDataInterop.OrgDataStretchModeEnum value)
        {
            switch (value)
            {
                // Repeat maps to None, which is the same result as an unknown value, so the two
                // cannot be told apart after conversion.
                case OrgDataInterop.OrgDataStretchModeEnum.orgDataStretchModeRepeat:
                    return StretchMode.None;
                case OrgDataInterop.OrgDataStretchModeEnum.orgDataStretchModeWordWrap:
                    return StretchMode.WordWrap;
                case OrgDataInterop.OrgDataStretchModeEnum.orgDataStretchModeResetFixed:
                    return StretchMode.Reset;
                case OrgDataInterop.OrgDataStretchModeEnum.orgDataStretchModeResetToOriginalSize:
                    return StretchMode.OriginalSize;
                default:
                    // we return the default value to have data integrity
                    return StretchMode.None;
            }
        }
    }
}

/*
 * Splits a legacy combined alignment flag into separate horizontal and vertical alignments. The
 * low four bits carry the horizontal part and the next four the vertical part, so one enum value
 * can be converted to either target type. ConvertTo picks the mapping by destination type, and the
 * two static helpers can also be called directly. Any bit pattern that matches no case falls back
 * to Stretch.
 */
using System;
using System.ComponentModel;
using System.Globalization;

using braraVio.Design.Contracts.ComponentModel;
using OrgDataInterop = braraVio.Interop.Data;

namespace braraVio.Core.DesigndataExport.Extensions
{
    public class AlignmentConverter : TypeConverter
    {
        public override Boolean CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            return sourceType == typeof(OrgDataInterop.OrgDataAlignEnum);
        }
        public override Boolean CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            return ((destinationType == typeof(HorizontalAlignment)) || (destinationType == typeof(VerticalAlignment)));
        }

        public override Object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, Object value, Type destinationType)
        {
            // A null value throws here from GetType before the type check. Any other source type,
            // including a plain int, is rejected with InvalidCastException.
            if (value.GetType() != typeof(OrgDataInterop.OrgDataAlignEnum))
            {
                throw new InvalidCastException("Source type is invalid: only '" + typeof(OrgDataInterop.OrgDataAlignEnum).Name + "' is supported!");
            }

            if (destinationType == typeof(HorizontalAlignment))
            {
                return ToHorizontalAlignment((OrgDataInterop.OrgDataAlignEnum)value);
            }
            if (destinationType == typeof(VerticalAlignment))
            {
                return ToVerticalAlignment((OrgDataInterop.OrgDataAlignEnum)value);
            }

            throw new NotSupportedException("Target type is not supported");
        }

        public static HorizontalAlignment ToHorizontalAlignment(OrgDataInterop.OrgDataAlignEnum align)
        {
            // Masking with 0x0f keeps only the horizontal bits, so a value of 0x21 is compared as
            // 0x01 and vertical flags never affect the result.
            switch ((OrgDataInterop.OrgDataAlignEnum)(((int)align) & 0x0f))
            {
                case OrgDataInterop.OrgDataAlignEnum.horizontalAlignLeft:
                    return HorizontalAlignment.Left;
                case OrgDataInterop.OrgDataAlignEnum.horizontalAlignCenter:
                    return HorizontalAlignment.Center;
                case OrgDataInterop.OrgDataAlignEnum.horizontalAlignRight:
                    return HorizontalAlignment.Right;
                default:
                    return HorizontalAlignment.Stretch;
            }
        }
        public static VerticalAlignment ToVerticalAlignment(OrgDataInterop.OrgDataAlignEnum align)
        {
            // Masking with 0xf0 keeps only the vertical bits, so 0x21 is compared as 0x20. Both
            // masks drop every bit above the lowest byte.
            switch ((OrgDataInterop.OrgDataAlignEnum)((int)align & 0xf0))
            {
                case OrgDataInterop.OrgDataAlignEnum.verticalAlignTop:
                    return VerticalAlignment.Top;
                case OrgDataInterop.OrgDataAlignEnum.verticalAlignCenter:
                    return VerticalAlignment.Center;
                case OrgDataInterop.OrgDataAlignEnum.verticalAlignBottom:
                    return VerticalAlignment.Bottom;
                default:
                    return VerticalAlignment.Stretch;
            }
        }
    }
}

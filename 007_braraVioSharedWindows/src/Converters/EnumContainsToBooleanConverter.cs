/*
 * Tests whether two values of the same enum type match by their names: the value and the converter
 * parameter are both turned into strings, and the result is true when either string contains the
 * other. Null or non-enum inputs, or inputs of differing enum types, give false.
 */
using System;
using System.Windows.Data;

namespace braraVio.Shared.Windows.Converters
{
    public class EnumContainsToBooleanConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (value == null || parameter == null)
                return false;

            var valueType = value.GetType();
            var parameterType = parameter.GetType();

            // Requiring one shared enum type keeps names from unrelated enums from being compared.
            if (!valueType.IsEnum || !parameterType.IsEnum || valueType != parameterType)
                return false;

            // For a [Flags] enum this yields comma-separated names, so value "Read, Write" matches
            // parameter Read through the substring test.
            var currentEnum = value.ToString();
            var parameterEnum = parameter.ToString();

            return !String.IsNullOrEmpty(currentEnum) && !String.IsNullOrEmpty(parameterEnum) &&
                (parameterEnum.Contains(currentEnum) || currentEnum.Contains(parameterEnum));
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}

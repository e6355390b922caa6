/*
 * Returns true when the bound value is a sequence with at least one element and false for null,
 * non-sequences or empty sequences; conversion back is not supported.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Data;

namespace braraVio.Shared.Windows.Converters
{
    public class CollectionNotNullConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (value == null) return false;
            // Through covariance only sequences of reference types pass this cast, so a List<int>
            // becomes null here and yields false.
            var tmp = value as IEnumerable<object>;
            if (tmp == null) return false;
            return tmp.Any();
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}

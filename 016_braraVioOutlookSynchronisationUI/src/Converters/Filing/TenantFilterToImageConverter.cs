/*
 * Shows a filter-on or filter-off icon for a boolean flag and builds a new BitmapImage on each
 * conversion; any input that is not a bool, including null, throws InvalidOperationException.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using braraVio.Outlook.Synchronisation.Common.Exceptions;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Converters.Filing
{
  [ValueConversion(typeof(bool), typeof(ImageSource))]
  public sealed class TenantFilterToImageConverter
    : IValueConverter
  {
    object IValueConverter.Convert
      (object value,
       Type targetType,
       object parameter,
       CultureInfo culture)
    {
      // A null or non-bool value throws instead of falling back, so the binding source must always
      // supply a bool.
      bool flag = value is bool ? (bool) value : throw new InvalidOperationException("value must be a boolean");
      if (!flag)
      {
        return new BitmapImage(new Uri("/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/filter_off_16.png", UriKind.Relative));
      }

      return new BitmapImage(new Uri("/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/filter_on_16.png", UriKind.Relative));
    }

    object IValueConverter.ConvertBack
      (object value,
       Type targetType,
       object parameter,
       CultureInfo culture)
    {
      // ConvertBack not applicable.
      return Binding.DoNothing;
    }
  }
}

/*
 * Turns a bound bool into a BitmapImage loaded from the Resources folder, with the converter
 * parameter choosing among the images shown for a true value; converting back is not supported.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Media.Imaging;

namespace braraVio.CRM.Attributes.Gui.ValueConverter
{
    [ValueConversion(typeof(bool), typeof(BitmapImage))]
    public class BoolToImageValueConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // A value that is not a bool becomes null here and so falls through to the default
            // image.
            bool? isSet = value as bool?;
            string imageName;

            // The parameter is only read once the value is true, so a false value with a null
            // parameter is fine; a true value with a parameter other than "true" or "false" also
            // gets the default image.
            if (isSet == true && parameter == null)
            {
                imageName = "Resources\\remove.png";
            } else if(isSet == true && parameter.Equals("true")) {
                imageName = "Resources\\new.png";
            } else if (isSet == true && parameter.Equals("false"))
            {
                imageName = "Resources\\edit.png";
            } else
            {
                imageName = "Resources\\default.png";
            }

            BitmapImage image = null;
            // If building the image throws, an empty BitmapImage is returned instead of letting
            // the exception reach the binding.
            try
            {
                image = new BitmapImage(new Uri(imageName, UriKind.Relative));
            }
            catch
            {
                image = new BitmapImage();
            }
            return image;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}

/*
 * Picks an icon by whether a Guid value is set. A non-empty Guid gives the repeat icon, and
 * anything else gives the default picture, both loaded by relative path.
 */
using System;
using System.Windows.Data;
using System.Windows.Media.Imaging;

namespace braraVio.AddOns.TaskManager.Gui.Library.ValueConverter
{
    [ValueConversion(typeof(Guid), typeof(BitmapImage))]
    public class RepeatToImageValueConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            BitmapImage img = null;
            var path = "Resources\\default.png";
            try
            {
                // A non-null value that is not a Guid fails this cast, and the catch below handles
                // it.
                if (value != null && (Guid)value != Guid.Empty)
                {
                    path = "Resources\\repeat_icon32.png";
                }
                img = new BitmapImage(new Uri(path, UriKind.Relative));
            }
            catch
            {
                // An exception from the cast or the image constructor yields an empty BitmapImage,
                // so the binding still receives an image object.
                img = new BitmapImage();
            }
            return img;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture) => throw new NotSupportedException();
    }
}

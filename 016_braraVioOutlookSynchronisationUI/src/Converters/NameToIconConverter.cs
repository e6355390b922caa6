/*
 * Turns a file name bound in XAML into a WPF image of the icon Windows associates with its
 * extension. A uniquely named temporary file stands in for the named file, so that file need not
 * exist.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Windows;
using System.Windows.Data;
using System.Windows.Interop;
using System.Windows.Media.Imaging;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Converters
{
    /// <summary>
    /// Shows a file by the icon that the system associates with its extension.
    /// </summary>
    [ValueConversion(typeof(string), typeof(System.Windows.Media.ImageSource))]
    public sealed class NameToIconConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Any non-string value or an empty name gives null, and no probe file is written.
            if (!(value is string fileName) || string.IsNullOrEmpty(fileName))
            {
                return null;
            }

            // The association is read from an empty file of the same extension.
            var probe = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + Path.GetExtension(fileName));
            File.WriteAllBytes(probe, new byte[0]);
            try
            {
                using (var icon = Icon.ExtractAssociatedIcon(probe))
                {
                    return icon == null ? null : Imaging.CreateBitmapSourceFromHIcon(icon.Handle, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions());
                }
            }
            finally
            {
                // Runs even when icon extraction throws, so no probe file stays in the temp
                // folder.
                File.Delete(probe);
            }
        }

        /// <summary>
        /// One-way only: binding back throws.
        /// </summary>
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture) => throw new NotSupportedException();
    }
}

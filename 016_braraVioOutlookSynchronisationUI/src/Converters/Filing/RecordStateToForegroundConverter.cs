/*
 * Maps a hidden flag to a text brush: false gives dark gray (ARGB 255, 51, 51, 51), and true gives
 * Gray. A value that is not a bool throws, and ConvertBack leaves the source unchanged.
 */
using System;
using System.Windows.Data;
using System.Windows.Media;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Converters.Filing
{
    [ValueConversion(typeof(bool), typeof(Brush))]
    public sealed class RecordStateToForegroundConverter : IValueConverter
    {
        /// <summary>
        /// Instance fields, so each converter instance builds and owns its own pair of brushes.
        /// </summary>
        private readonly SolidColorBrush _regularBrush = new SolidColorBrush(Color.FromArgb(255, 51, 51, 51));
        private readonly SolidColorBrush _hiddenBrush = new SolidColorBrush(Colors.Gray);

        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (!(value is bool isHidden))
            {
                // Unlike the match converter, a null or non-bool value raises an exception here
                // instead of getting a default brush.
                throw new InvalidOperationException("value must be a boolean");
            }

            if (!isHidden)
            {
                return _regularBrush;
            }

            return _hiddenBrush;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            return Binding.DoNothing;
        }
    }
}

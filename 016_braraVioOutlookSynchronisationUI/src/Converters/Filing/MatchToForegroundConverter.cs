/*
 * Chooses the text brush for a group entry. An entry with a record id, or any bound value that is
 * not such an entry, gets dark gray (ARGB 255, 51, 51, 51). An entry without one gets Gray.
 * ConvertBack leaves the source unchanged.
 */
using System;
using System.Windows.Data;
using System.Windows.Media;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Converters.Filing
{
    [ValueConversion(typeof(Brush), typeof(Brush))]
    public sealed class MatchToForegroundConverter : IValueConverter
    {
        /// <summary>
        /// Static brushes are created once and shared by every instance and every binding of this
        /// converter.
        /// </summary>
        private static readonly SolidColorBrush RegularBrush = new SolidColorBrush(Color.FromArgb(255, 51, 51, 51));
        private static readonly SolidColorBrush EmptyBrush = new SolidColorBrush(Colors.Gray);

        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Null or an unrelated value is drawn in the regular color, not gray.
            if (!(value is IRootSeletion<GroupInfo> v))
            {
                return RegularBrush;
            }

            // An entry with a record id is drawn regular, one without in gray.
            if (string.IsNullOrEmpty(v.RecordOid) == false)
            {
                return RegularBrush;
            }

            // Both a null and an empty RecordOid end here.
            return EmptyBrush;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            return Binding.DoNothing;
        }
    }
}

/*
 * Shows an element only when its archiving state matches one of the names in the pipe-separated
 * converter parameter. Names are parsed case-insensitively and unparseable ones are skipped, so
 * "completed|CompletedWithWarnings" is Visible for either state and Collapsed otherwise.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using braraVio.ePost.Filing.Contexts;

namespace braraVio.ePost.Filing.Converters
{
	[ValueConversion(typeof(ArchivingState), typeof(System.Windows.Visibility))]
	public sealed class ArchivingStateToVisibilityConverter : IValueConverter
	{
		public Object Convert(Object value, Type targetType, Object parameter, System.Globalization.CultureInfo culture)
		{
			var state = (ArchivingState)value;
			var param = (String)parameter;
			var statesToCompareWith = param.Split('|' );

			foreach (var stateAsString in statesToCompareWith)
			{

				ArchivingState otherState;
				if (Enum.TryParse(stateAsString, true, out otherState))
				{
					if (otherState == state)
					{
						return System.Windows.Visibility.Visible;
					}
				}
			}

			return System.Windows.Visibility.Collapsed;
		}

		public Object ConvertBack(Object value, Type targetType, Object parameter, CultureInfo culture)
		{
			return Binding.DoNothing;
		}
	}
}

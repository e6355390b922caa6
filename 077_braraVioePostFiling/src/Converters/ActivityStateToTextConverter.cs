/*
 * Turns a database activity state into a German status line for the view; Idle and any unlisted
 * state give an empty string, and a value that is not an ActivityState fails at the unboxing cast.
 */
using System;
using System.Windows.Data;

namespace braraVio.ePost.Filing.Converters
{
	[ValueConversion(typeof(ActivityState), typeof(String))]
	public sealed class ActivityStateToTextConverter : IValueConverter
	{
		public Object Convert(Object value, Type targetType, Object parameter, System.Globalization.CultureInfo culture)
		{
			var state = (ActivityState) value;
			switch (state)
			{
					case ActivityState.Idle:
					return String.Empty;
					case ActivityState.Disconnected:
					return "Es besteht keine Verbindung zur Datenbank ...";
					case ActivityState.Initializing:
					return "Verbindung zur Datenbank wird hergestellt ...";
					case ActivityState.Searching:
					return "Datenbank wird durchsucht ...";
				default:
					return String.Empty;
			}
		}

		public Object ConvertBack(Object value, Type targetType, Object parameter, System.Globalization.CultureInfo culture)
		{
			return Binding.DoNothing;
		}
	}
}

using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using braraVio.ePost.Auxiliary.Helpers;

namespace braraVio.ePost.Filing.Converters
{
	/// <summary>
	/// Maps a tenant filter flag to its on or off icon; only booleans are accepted.
	/// </summary>
	[ValueConversion(typeof(Boolean), typeof(ImageSource))]
	public sealed class TenantFilterToImageConverter : IValueConverter
	{

		public Object Convert(Object value, Type targetType, Object parameter, CultureInfo culture)
		{

			// A null or non-boolean value throws rather than returning an empty image, so the
			// binding must always supply a bool.
			var valueAsBool = value as bool?;
			if (valueAsBool == null)
				throw new InvalidOperationException("value must b a boolean");

			// A new BitmapImage is built on every call; nothing is cached here.
			return valueAsBool.Value
				       ? new BitmapImage(Pack.GetRelativePath(typeof(TenantFilterToImageConverter).Assembly, "/Assets/filter_on_16.png"))
				       : new BitmapImage(Pack.GetRelativePath(typeof(TenantFilterToImageConverter).Assembly, "/Assets/filter_off_16.png"));
		}

		/// <summary>
		/// Converts a value. 
		/// </summary>
		/// <returns>
		/// A converted value. If the method returns null, the valid null value is used.
		/// </returns>
		/// <param name="value">The value that is produced by the binding target.</param>
		/// <param name="targetType">The type to convert to.</param>
		/// <param name="parameter">The converter parameter to use.</param>
		/// <param name="culture">The culture to use in the converter.</param>
		public Object ConvertBack(Object value, Type targetType, Object parameter, CultureInfo culture)
		{
			return Binding.DoNothing;
		}
	}
}

/*
 * Picks a 16-pixel icon for a table name, caching one BitmapImage per known name. A recognised
 * name gets its image created on first use and reused afterwards. Null gives null; unknown names
 * and non-string values fall back to the default table icon.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using braraVio.ePost.Auxiliary.Helpers;

namespace braraVio.ePost.Filing.Converters
{
	[ValueConversion(typeof(Object), typeof(ImageSource))]
	public sealed class TableToImageConverter : IValueConverter
	{
		#region Konstanten

		private const String DefaultImageUrl = "/braraVio.ePost.Filing;component/Assets/table_16.png";
		private const String AddressImageUrl = "/braraVio.ePost.Filing;component/Assets/address_16.png";
		private const String ContactImageUrl = "/braraVio.ePost.Filing;component/Assets/contact_16.png";
		private const String ProjectImageUrl = "/braraVio.ePost.Filing;component/Assets/project_16.png";
		private const String InvoiceActivityImageUrl = "/braraVio.ePost.Filing;component/Assets/invoice_activity_table_16.png";
		private const String ActivityImageUrl = "/braraVio.ePost.Filing;component/Assets/activity_table_16.png";
		private const String SupportImageUrl = "/braraVio.ePost.Filing;component/Assets/support_query_table_16.png";
		private const String ContractImageUrl = "/braraVio.ePost.Filing;component/Assets/contract_activity_table_16.png";

		#endregion
		#region Felder

		/// <summary>
		/// Cache keyed by table name; "__default" holds the fallback image created in the
		/// constructor.
		/// </summary>
		private readonly IDictionary<Object, ImageSource> _images;

		#endregion
		#region Konstruktors

		public TableToImageConverter()
		{
			_images = new Dictionary<Object, ImageSource>
			{
				{ "__default", new BitmapImage(new Uri(DefaultImageUrl, UriKind.Relative)) }
			};
		}
		#endregion
		#region Verwaltungsmethoden

		public Object Convert(Object value, Type targetType, Object parameter, CultureInfo culture)
		{
			if (value == null)
			{
				return null;
			}

			// Unknown names are never added, so each such call runs CreateImage again and then
			// gets the default.
			if (!IsImageCreated(value))
			{
				CreateImage(value);
			}

			return GetImage(value);
		}

		/// <summary>
		/// Returns the cached image for a known name; everything else, including non-string values,
		/// gets the default.
		/// </summary>
		private Object GetImage(Object value)
		{
			var asString = value as String;
			if (asString != null)
			{
				if (_images.ContainsKey(asString))
				{
					return _images[asString];
				}
			}

			return _images["__default"];
		}

		public Object ConvertBack(Object value, Type targetType, Object parameter, CultureInfo culture)
		{
			return Binding.DoNothing;
		}

		private bool IsImageCreated(Object value)
		{
			var asString = value as String;
			if (asString != null)
			{
				if (_images.ContainsKey(asString))
				{
					return true;
				}
			}

			return false;
		}

		/// <summary>
		/// Adds an entry only for the listed table names, each mapped to its asset URI; other
		/// strings leave the cache unchanged.
		/// </summary>
		private void CreateImage(Object value)
		{
			var asString = value as String;
			if (asString != null)
			{
				if (asString == "OSSPM_Supportanfragen")
				{
					_images.Add(asString, new BitmapImage(new Uri(SupportImageUrl, UriKind.Relative)));
				}
				else if (asString == "vv_VertragsAktivitaeten")
				{
					_images.Add(asString, new BitmapImage(new Uri(ContractImageUrl, UriKind.Relative)));
				}
				else if (asString == "Ansprechpartner")
				{
					_images.Add(asString, new BitmapImage(new Uri(ContactImageUrl, UriKind.Relative)));
				}
				else if (asString == "PRJ_Projekte")
				{
					_images.Add(asString, new BitmapImage(new Uri(ProjectImageUrl, UriKind.Relative)));
				}
				else if (asString == "Rechnungsaktivitaeten")
				{
					_images.Add(asString, new BitmapImage(new Uri(InvoiceActivityImageUrl, UriKind.Relative)));
				}
				else if (asString == "Aktivitaeten")
				{
					_images.Add(asString, new BitmapImage(new Uri(ActivityImageUrl, UriKind.Relative)));
				}
				else if (asString == "Adressen")
				{
					_images.Add(asString, new BitmapImage(new Uri(AddressImageUrl, UriKind.Relative)));
				}
			}
		}
		#endregion
	}
}

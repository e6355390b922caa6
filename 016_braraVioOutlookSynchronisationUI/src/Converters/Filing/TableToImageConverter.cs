/*
 * Maps a table name string to a 16-pixel icon from the assembly resources. Known names get their
 * own icon, while other strings and non-string values fall back to a default table icon, and null
 * yields null. Icons are created lazily and cached per converter instance, so each recognised name
 * is loaded at most once.
 */
using System;
using System.Collections.Generic;
using System.Windows.Data;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using braraVio.Outlook.Synchronisation.Common.Exceptions;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Converters.Filing
{
  [ValueConversion(typeof(object), typeof(ImageSource))]
  public sealed class TableToImageConverter : IValueConverter
  {
    #region Fields

    /// <summary>
    /// The default icon, loaded up front in the constructor under the reserved key "__default"; the
    /// other constants are loaded only when their table name first appears.
    /// </summary>
    private const string DefaultImageUrl = "/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/table_16.png";
    private const string AddressImageUrl = "/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/address_16.png";
    private const string ContactImageUrl = "/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/contact_16.png";
    private const string ProjectImageUrl = "/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/project_16.png";
    private const string InvoiceActivityImageUrl = "/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/invoice_activity_table_16.png";
    private const string ActivityImageUrl = "/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/activity_table_16.png";
    private const string SupportImageUrl = "/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/support_query_table_16.png";
    private const string ContractImageUrl = "/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/contract_activity_table_16.png";

    /// <summary>
    /// Cache keyed by table name plus the "__default" entry; it only grows and is never cleared.
    /// </summary>
    private readonly IDictionary<object, ImageSource> _images;

    #endregion Fields

    public TableToImageConverter()
    {
      _images = new Dictionary<object, ImageSource>
      {
        {
          "__default", new BitmapImage(new Uri(DefaultImageUrl, UriKind.Relative))
        }
      };
    }

    #region IValueConverter implementation

    public object Convert
      (object value,
       Type targetType,
       object parameter,
       System.Globalization.CultureInfo culture)
    {
      if (value == null) return null;
      // Unknown names pass through CreateImage without adding anything, so they are checked again
      // on every call and always end at the default icon.
      if (!IsImageCreated(value)) CreateImage(value);

      return GetImage(value);
    }

    public object ConvertBack
      (object value,
       Type targetType,
       object parameter,
       System.Globalization.CultureInfo culture)
    {
      // ConvertBack not applicable.
      return Binding.DoNothing;
    }

    #endregion IValueConverter implementation

    #region Backend

    private object GetImage(object value)
    {
      // Falls back to the default icon for non-strings and for names that CreateImage did not
      // recognise.
      if (value is string stringValue && _images.ContainsKey(stringValue))
      {
        return _images[stringValue];
      }

      return _images["__default"];
    }

    private bool IsImageCreated(object value)
    {
      if (value is string stringValue && _images.ContainsKey(stringValue))
      {
        return true;
      }

      return false;
    }

    private void CreateImage(object value)
    {
      // Matching is exact and case-sensitive: "Adressen" gets the address icon, while "adressen"
      // gets the default.
      if (value is string stringValue)
      {
        switch (stringValue)
        {
          case "OSSPM_Supportanfragen":
            _images.Add(stringValue, new BitmapImage(new Uri(SupportImageUrl, UriKind.Relative)));
            break;

          case "vv_VertragsAktivitaeten":
            _images.Add(stringValue, new BitmapImage(new Uri(ContractImageUrl, UriKind.Relative)));
            break;

          case "Ansprechpartner":
            _images.Add(stringValue, new BitmapImage(new Uri(ContactImageUrl, UriKind.Relative)));
            break;

          case "PRJ_Projekte":
            _images.Add(stringValue, new BitmapImage(new Uri(ProjectImageUrl, UriKind.Relative)));
            break;

          case "Rechnungsaktivitaeten":
            _images.Add(stringValue, new BitmapImage(new Uri(InvoiceActivityImageUrl, UriKind.Relative)));
            break;

          case "Aktivitaeten":
            _images.Add(stringValue, new BitmapImage(new Uri(ActivityImageUrl, UriKind.Relative)));
            break;

          case "Adressen":
            _images.Add(stringValue, new BitmapImage(new Uri(AddressImageUrl, UriKind.Relative)));
            break;
        }
      }
    }

    #endregion Backend
  }
}

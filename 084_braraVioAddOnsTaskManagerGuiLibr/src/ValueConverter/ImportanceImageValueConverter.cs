namespace braraVio.AddOns.TaskManager.Gui.Library.ValueConverter
{
  using System;
  using System.Globalization;
  using System.Windows.Data;
  using System.Windows.Media.Imaging;
  using braraVio.AddOns.TaskManager.Model;

  /// <summary>
  /// Value converter class to convert an importance <see cref="string"/> value into a <see cref="BitmapImage"/> value.
  /// </summary>
  [ValueConversion(typeof(string), typeof(BitmapImage))]
  public class ImportanceImageValueConverter : IValueConverter
  {
    /// <summary>
    /// Converts the specified value.
    /// </summary>
    /// <param name="value">The value. Should by of type <see cref="string"/>.</param>
    /// <param name="targetType">The target type. Not used.</param>
    /// <param name="parameter">The parameter. Not used.</param>
    /// <param name="culture">>The current culture of the runtime is not used.</param>
    /// <returns>Returns a <see cref="BitmapImage"/> for the importance.</returns>
    public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
    {
      string importance;
      if (value == null)
      {
        // A null value is shown as Normal importance.
        importance = Importance.Normal.ToString();
      }
      else
      {
        importance = value.ToString();
      }

      BitmapImage productImage;
      try
      {
        string imageFileName;
        // Besides the enum names, values starting with a letter or digit code are grouped: D, 0
        // and 3 are low; 2 is normal; A, B, C and 1 are high. Low is tested first, so a value
        // matching two groups takes the earlier one.
        if (importance == Importance.Low.ToString() || importance.StartsWith("D") || importance.StartsWith("0") || importance.StartsWith("3"))
        {
          imageFileName = @"Resources\PrioGreen.png";
        }
        else if (importance == Importance.Normal.ToString() || importance.StartsWith("2"))
        {
          imageFileName = @"Resources\default.png";
        }
        else if (importance == Importance.High.ToString() || importance.StartsWith("A") || importance.StartsWith("B") || importance.StartsWith("C") || importance.StartsWith("1"))
        {
          imageFileName = @"Resources\PrioRed.png";
        }
        else
        {
          imageFileName = @"Resources\default.png";
        }

        // A relative URI, resolved against the application's base location.
        productImage = new BitmapImage(new Uri(imageFileName, UriKind.Relative));
      }
      catch
      {
        // If the image cannot be created, an empty BitmapImage is returned so the binding still
        // receives an image.
        productImage = new BitmapImage();
      }

      return productImage;
    }

    /// <summary>
    /// Converts the specified value.
    /// </summary>
    /// <param name="value">The value.</param>
    /// <param name="targetType">The target type.</param>
    /// <param name="parameter">The parameter.</param>
    /// <param name="culture">>The current culture of the runtime is not used.</param>
    /// <returns>Does not return anything and throws an exception.</returns>
    public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
    {
      throw new NotImplementedException();
    }
  }
}

namespace braraVio.AddOns.TaskManager.Gui.Library.ValueConverter
{
  using System;
  using System.Globalization;
  using System.Windows.Data;
  using braraVio.AddOns.TaskManager.Model;
  using Properties = braraVio.AddOns.TaskManager.Gui.Library.Resources.Globalization.Strings;

  /// <summary>
  /// Value converter class to convert a <see cref="string"/> value into a <see cref="string"/> value.
  /// </summary>
  [ValueConversion(typeof(string), typeof(string))]
  class ImportanceStringValueConverter : IValueConverter
  {
    /// <summary>
    /// Converts a <see cref="string"/> value into a <see cref="string"/> value.
    /// </summary>
    /// <param name="value">The <see cref="string"/> value.</param>
    /// <param name="targetType">The target type. Should be <see cref="string"/>.</param>
    /// <param name="parameter">The parameter is not used.</param>
    /// <param name="culture">The current culture of the runtime is not used.</param>
    /// <returns>Returns a <see cref="string"/> value.</returns>
    public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
    {
      if (value == null)
      {
        return string.Empty;
      }

      // Values that are not one of the three enum names are passed through unchanged.
      string importance = value.ToString();

      if (importance == Importance.Low.ToString())
      {
        return Properties.Importance_Low;
      }

      if (importance == Importance.Normal.ToString())
      {
        return Properties.Importance_Normal;
      }

      if (importance == Importance.High.ToString())
      {
        return Properties.Importance_High;
      }

      return importance;
    }

    /// <summary>
    /// Converts a localized <see cref="string"/> value back into an importance <see cref="string"/> value.
    /// </summary>
    /// <param name="value">The <see cref="string"/> value.</param>
    /// <param name="targetType">The target type. Should be <see cref="string"/>.</param>
    /// <param name="parameter">The parameter is not used.</param>
    /// <param name="culture">The current culture of the runtime is not used.</param>
    /// <returns>Returns a <see cref="string"/> value.</returns>
    public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
    {
      // Reverses Convert by comparing with the localized texts. Unknown text is returned as it is,
      // and a null value throws.
      string importance = value.ToString();

      if (importance == Properties.Importance_Low)
      {
        return Importance.Low.ToString();
      }

      if (importance == Properties.Importance_Normal)
      {
        return Importance.Normal.ToString();
      }

      if (importance == Properties.Importance_High)
      {
        return Importance.High.ToString();
      }

      return importance;
    }
  }
}

namespace braraVio.AddOns.TaskManager.Gui.Library.ValueConverter
{
  using System;
  using System.Globalization;
  using System.Windows.Data;
  using braraVio.AddOns.TaskManager.Model;
  using Properties = braraVio.AddOns.TaskManager.Gui.Library.Resources.Globalization.Strings;

  /// <summary>
  /// Value converter class to convert a <see cref="DateGroup"/> value into a <see cref="string"/> value.
  /// </summary>
  [ValueConversion(typeof(DateGroup), typeof(string))]
  internal class DateGroupStringValueConverter : IValueConverter
  {
    /// <summary>
    /// Converts a <see cref="DateGroup"/> value into a <see cref="string"/> value.
    /// </summary>
    /// <param name="value">The <see cref="DateGroup"/> value.</param>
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

      // An empty string gives empty text rather than falling through to the cast below.
      if (value.GetType() == typeof(string) && string.IsNullOrEmpty((string)value))
      {
        return string.Empty;
      }

      DateGroup grp;

      try
      {
        // Only a boxed DateGroup unboxes here; any other type, including a boxed int, throws, and
        // its ToString is returned instead.
        grp = (DateGroup)value;
      }
      catch
      {
        return value.ToString();
      }

      switch (grp)
      {
        case DateGroup.Older:
          return Properties.DateGroup_Older;
        case DateGroup.LastMonth:
          return Properties.DateGroup_LastMonth;
        case DateGroup.CurrentMonthStart:
          return Properties.DateGroup_CurrentMonthStart;
        case DateGroup.LastWeek:
          return Properties.DateGroup_LastWeek;
        case DateGroup.CurrentWeek:
          return Properties.DateGroup_CurrentWeek;
        case DateGroup.NextWeek:
          return Properties.DateGroup_NextWeek;
        case DateGroup.CurrentMonthEnd:
          return Properties.DateGroup_CurrentMonthEnd;
        case DateGroup.NextMonth:
          return Properties.DateGroup_NextMonth;
        case DateGroup.Later:
          return Properties.DateGroup_Later;
        // A value not defined in the enum is shown as the current week.
        default:
          return Properties.DateGroup_CurrentWeek;
      }
    }

    /// <summary>
    /// Converts a <see cref="string"/> value into a <see cref="DateGroup"/> value. USE NOT ALLOWED.
    /// </summary>
    /// <param name="value">The <see cref="string"/> value.</param>
    /// <param name="targetType">The target type. Should be <see cref="DateGroup"/>.</param>
    /// <param name="parameter">The parameter is not used.</param>
    /// <param name="culture">The current culture of the runtime is not used.</param>
    /// <returns>Does not return anything and throws an exception.</returns>
    public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
    {
      // One-way converter only; a TwoWay binding throws here.
      throw new NotImplementedException();
    }
  }
}

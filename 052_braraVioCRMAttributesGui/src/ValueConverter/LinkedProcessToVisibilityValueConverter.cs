/*
 * Combines two bool inputs, whether the element is in the set and a second flag, into a Visibility
 * that is Visible only when both are true. When the parameter is a boxed bool true, it returns a
 * bool instead: the negation of that Visible case. An optional third input, a list of User,
 * replaces the second flag with whether that list has any entries.
 */
using braraVio.CRM.Model;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Data;

namespace braraVio.CRM.Attributes.Gui.ValueConverter
{
    /// <summary>
    /// Konvertiert die IsInSet bestimmung, ob das Element hinzugefügt werden kann, auf Basis ob ein Element im Set schon existiert oder nicht
    /// </summary>
    public class LinkedProcessToVisibilityValueConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {     
            bool invert = false;
            // Only a parameter whose runtime type is bool is honoured; a string such as "True"
            // leaves invert false.
            if (parameter != null && parameter.GetType() == typeof(bool))
            {
                invert = (bool)parameter;
            }
              
            // Too few inputs or non-bool inputs give the fallback: true in inverted mode,
            // Collapsed otherwise, so the return type depends on the mode.
            if (values.Count() < 2 || values[0].GetType() != typeof(bool) || values[1].GetType() != typeof(bool))
            {
                if(invert)
                {
                    return true;
                }
                return Visibility.Collapsed;
            } else
            {
                bool attributeIsInSet = (bool)values[0];
                bool isHorizonActive = (bool)values[1];
                // With exactly three inputs the second bool is ignored: one user in the list gives
                // true, while an empty list, null or any other type gives false.
                if (values.Count() == 3)
                {
                    isHorizonActive = false;
                    if (values[2] != null)
                    {
                        if (values[2] is IList<User> users)
                        {                 
                            isHorizonActive = users.Count > 0;
                        }
                    }
                }

                // Inverted mode returns false only when both flags are true, so it can be bound
                // where the Visible case should disable or hide something else.
                if (invert)
                {
                    if (attributeIsInSet && isHorizonActive)
                    {
                        return false;
                    }
                    else
                    {
                        return true;
                    }
                }
                else
                {
                    if (attributeIsInSet && isHorizonActive)
                    {
                        return Visibility.Visible;
                    }
                    else
                    {
                        return Visibility.Collapsed;
                    }
                }
            }
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}

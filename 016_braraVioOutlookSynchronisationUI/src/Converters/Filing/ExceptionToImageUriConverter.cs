/*
 * Picks a 16-pixel icon path for an error context: the warning image when the context's exception
 * implements IWarning, and the error image otherwise. The paths are returned as resource-path
 * strings for the binding to turn into an image source.
 */
using System;
using braraVio.Outlook.Synchronisation.API.Interfaces.Common.Exceptions;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Converters.Filing
{
    public sealed class ExceptionToImageUriConverter : System.Windows.Data.IValueConverter
    {
        /// <summary>
        /// Implemented explicitly, so Convert can only be called through IValueConverter, as
        /// bindings do.
        /// </summary>
        object System.Windows.Data.IValueConverter.Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (!(value is IErrorContext context))
            {
                // Binding.DoNothing leaves the target's current image in place for values that are
                // not an error context.
                return System.Windows.Data.Binding.DoNothing;
            }

            if (context.Exception is IWarning)
            {
                return "/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/warning_16.png";
            }

            // Also taken when Exception is null, since null is not an IWarning.
            return "/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/error_16.png";
        }

        object System.Windows.Data.IValueConverter.ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            return System.Windows.Data.Binding.DoNothing;
        }
    }
}

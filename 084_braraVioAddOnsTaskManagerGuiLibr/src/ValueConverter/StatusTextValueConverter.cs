/*
 * Translates a status into localized text by comparing the value's ToString() with each Status
 * member's name. It therefore accepts either a Status enum or a string holding the name. Text that
 * matches no member is passed through unchanged, and null becomes empty. The class is internal.
 */
using System;
using System.Windows.Data;
using braraVio.AddOns.TaskManager.Gui.Library.Resources.Globalization;
using braraVio.AddOns.TaskManager.Model;

namespace braraVio.AddOns.TaskManager.Gui.Library.ValueConverter
{
    [ValueConversion(typeof(string), typeof(string))]
    class StatusTextValueConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (value == null)
            {
                return string.Empty;
            }
            // A boxed Status.InProgress and the string "InProgress" both produce "InProgress". The
            // == comparisons below are ordinal and case-sensitive, so "inprogress" matches
            // nothing.
            var status = value.ToString();
            if (status == Status.NotStarted.ToString())
            {
                return Strings.State_NotStarted;
            }
            if (status == Status.Acknowledged.ToString())
            {
                return Strings.State_Acknowledged;
            }
            if (status == Status.InProgress.ToString())
            {
                return Strings.State_InProgress;
            }
            if (status == Status.InWaiting.ToString())
            {
                return Strings.State_InWaiting;
            }
            if (status == Status.Deferred.ToString())
            {
                return Strings.State_Deferred;
            }
            if (status == Status.ReadyMade.ToString())
            {
                return Strings.State_ReadyMade;
            }
            if (status == Status.Complete.ToString())
            {
                return Strings.State_Complete;
            }
            // Text with no match comes back as given. An undefined enum number, for example, shows
            // as its digits.
            return status;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture) => throw new NotSupportedException();
    }
}

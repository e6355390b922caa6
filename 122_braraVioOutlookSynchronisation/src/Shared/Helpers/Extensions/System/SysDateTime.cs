using System;
using System.Globalization;
using braraVio.Outlook.Synchronisation.Shared.Constants.Syncing;

namespace braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.System
{
    /// <summary>
    /// Static class for DateTime based extensions.
    /// </summary>
    public static class SysDateTime
    {
        /// <summary>
        /// Converts a value of seconds to a Date and Time object.
        /// </summary>
        /// <param name="seconds"></param>
        /// <returns></returns>
        public static DateTime ConvertFromSeconds(this double seconds)
        {
            return Boundaries.UnixEpoch.AddSeconds(seconds);
        }

        /// <summary>
        /// Converts a Date and Time object to a value of seconds. 
        /// </summary>
        /// <param name="dateTime"></param>
        /// <returns></returns>
        public static double ConvertToSeconds(this DateTime dateTime)
        {
            // Placeholder dates map to 0 seconds instead of a large negative offset.
            return CheckIfDefault(dateTime) ? 0 : (dateTime - Boundaries.UnixEpoch).TotalSeconds;
        }

        /// <summary>
        /// Get an date range in dateTime-format and convert it to string[startDate, endDate].
        /// </summary> 
        /// <param name="dateTimeUtc"></param>
        /// <param name="pastDays"></param>
        /// <param name="futureDays"></param>
        /// <returns></returns>
        public static string[] GetDateRangeToString(this DateTime dateTimeUtc, int pastDays, int futureDays)
        {
            var dateRange = dateTimeUtc.GetDateRange(pastDays, futureDays);
            // The "/" in the pattern is a culture date separator; en-US keeps it as "/". The day
            // comes first despite the culture.
            var startDate = dateRange[0].ToString("dd/MM/yyyy", CultureInfo.CreateSpecificCulture("en-US"));
            var endDate = dateRange[1].ToString("dd/MM/yyyy", CultureInfo.CreateSpecificCulture("en-US"));

            return new[] { startDate, endDate };
        }

        /// <summary>
        /// Get an date range in dateTime-format.
        /// </summary>
        /// <param name="dateTimeUtc"></param>
        /// <param name="pastDays"></param>
        /// <param name="futureDays"></param>
        /// <returns></returns>
        public static DateTime[] GetDateRange(this DateTime dateTimeUtc, int pastDays, int futureDays)
        {
            // Only the day is shifted; the time of day from the input is kept.
            var startDate = dateTimeUtc.AddDays(-pastDays);
            var endDate = dateTimeUtc.AddDays(futureDays);

            return new[] { startDate, endDate };
        }

        public static bool CheckIfDefault(this DateTime dateTime)
        {
            return dateTime.Equals(Boundaries.DefaultOlDateTime) || dateTime.Equals(Boundaries.DefaultOrgDateTime);
        }

        /// <summary>
        /// Rounds up to the next half hour from the current local time, placed on the date of the
        /// argument. Example: at 14:10 gives 14:30; at 14:45 gives 15:00.
        /// </summary>
        public static DateTime GetDefaultOlTime(this DateTime dateTime)
        {
            var now = DateTime.Now;

            var next = now.Minute;
            if (next < 30)
            {
                return new DateTime(dateTime.Year, dateTime.Month, dateTime.Day, now.Hour, 30, 0);
            }
            // AddHours(1) is applied after building the date, so at 23:45 the result rolls over to
            // the next day.
            return new DateTime(dateTime.Year, dateTime.Month, dateTime.Day, now.Hour, 0, 0).AddHours(1);
        }

        /// <summary>
        /// Same rounding as GetDefaultOlTime, but based on the current UTC hour and minute.
        /// </summary>
        public static DateTime GetDefaultUtcOlTime(this DateTime dateTime)
        {
            var now = DateTime.UtcNow;

            var next = now.Minute;
            if (next < 30)
            {
                return new DateTime(dateTime.Year, dateTime.Month, dateTime.Day, now.Hour, 30, 0);
            }
            return new DateTime(dateTime.Year, dateTime.Month, dateTime.Day, now.Hour, 0, 0).AddHours(1);
        }
    }
}

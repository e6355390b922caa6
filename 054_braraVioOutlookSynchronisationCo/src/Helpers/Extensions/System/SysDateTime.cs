/*
 * Converts between DateTime values and seconds since Boundaries.UnixEpoch, builds day windows
 * around a date, and proposes the next half-hour slot for new Outlook items.
 */
using System;
using System.Globalization;
using braraVio.Outlook.Synchronisation.API.Constants.Syncing;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System
{
    public static class SysDateTime
    {
        #region Methods

        public static DateTime ConvertFromSeconds(this double seconds) => Boundaries.UnixEpoch.AddSeconds(seconds);

        public static double ConvertToSeconds(this DateTime dateTime)
        {
            // Both default sentinels map to 0, so converting back yields the epoch, not the
            // sentinel.
            return dateTime.CheckIfDefault() ? 0 : (dateTime - Boundaries.UnixEpoch).TotalSeconds;
        }

        public static string[] GetDateRangeToString(this DateTime dateTimeUtc, int pastDays, int futureDays)
        {
            var range = GetDateRange(dateTimeUtc, pastDays, futureDays);
            // The day comes first, and the en-US culture fixes '/' as the separator whatever the
            // machine's culture.
            var daysAgo = range[0].ToString("dd/MM/yyyy", CultureInfo.CreateSpecificCulture("en-US"));
            var daysForward = range[1].ToString("dd/MM/yyyy", CultureInfo.CreateSpecificCulture("en-US"));
            return new[] { daysAgo, daysForward };
        }

        public static DateTime[] GetDateRange(this DateTime dateTimeUtc, int pastDays, int futureDays)
        {
            var daysAgo = dateTimeUtc.AddDays(pastDays * -1);
            var daysForward = dateTimeUtc.AddDays(futureDays);
            return new[] { daysAgo, daysForward };
        }

        public static bool CheckIfDefault(this DateTime dateTime) =>
            dateTime.Equals(Boundaries.DefaultOlDateTime)
            || dateTime.Equals(Boundaries.DefaultOrgDateTime);

        public static DateTime GetDefaultOlTime(this DateTime dateTime)
        {
            // returns the next halve hour
            var now = DateTime.Now;
            // The date comes from the argument but the hour comes from the local clock: 14:10
            // gives 14:30, 14:30 or 14:45 give 15:00, and 23:40 rolls over into the next day.
            return now.Minute < 30 ? new DateTime(dateTime.Year, dateTime.Month, dateTime.Day, now.Hour, 30, 0) : new DateTime(dateTime.Year, dateTime.Month, dateTime.Day, now.Hour, 0, 0).AddHours(1);
        }

        public static DateTime GetDefaultUtcOlTime(this DateTime dateTime)
        {
            // returns the next halve hour
            var now = DateTime.UtcNow;
            // Same rule, with the hour and minute taken from the UTC clock.
            return now.Minute < 30 ? new DateTime(dateTime.Year, dateTime.Month, dateTime.Day, now.Hour, 30, 0) : new DateTime(dateTime.Year, dateTime.Month, dateTime.Day, now.Hour, 0, 0).AddHours(1);
        }

        #endregion
    }
}

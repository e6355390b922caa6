using System;

// ReSharper disable RedundantNameQualifier
namespace braraVio.AddOns.TaskManager.Model
// ReSharper restore RedundantNameQualifier
{
    /// <summary>
    /// Contains start and end of various dates used in Alarm class.
    /// </summary>
    internal static class DateTimes
    {
        #region Constructor

        /// <summary>
        /// Static constructor for DateTimes.
        /// </summary>
        static DateTimes()
        {
            // CurrentMonthStart
            CurrentMonthStart = new DateTime(DateTime.Now.Year, DateTime.Now.Month, 1, 0, 0, 0);

            // CurrentMonthEnd
            CurrentMonthEnd = new DateTime(DateTime.Now.Year, DateTime.Now.Month,
                                           new DateTime(DateTime.Now.AddMonths(1).Year, DateTime.Now.AddMonths(1).Month, 1).AddDays(-1).Day,
                                           23, 59, 59);

            // LastMonthStart
            LastMonthStart = new DateTime(DateTime.Now.AddMonths(-1).Year, DateTime.Now.AddMonths(-1).Month, 1, 0, 0, 0);
            
            // NextMonthEnd
            NextMonthEnd = new DateTime(DateTime.Now.AddMonths(1).Year, DateTime.Now.AddMonths(1).Month,
                                        new DateTime(DateTime.Now.AddMonths(2).Year, DateTime.Now.AddMonths(2).Month,1).AddDays(-1).Day,
                                        23, 59, 59);

            // Day of the week counted from Monday (1) to Sunday (7).
            int dayOfWeek = ((int)DateTime.Now.DayOfWeek + 6) % 7 + 1;

            // LastWeekStart
            LastWeekStart = DateTime.Now.AddDays((-dayOfWeek - 6)).AddHours(-DateTime.Now.Hour).AddMinutes(-DateTime.Now.Minute).AddSeconds(-DateTime.Now.Second);

            // CurrentWeekStart
            CurrentWeekStart = DateTime.Now.AddDays((-(dayOfWeek - 1))).AddHours(-DateTime.Now.Hour).AddMinutes(-DateTime.Now.Minute).AddSeconds(-DateTime.Now.Second);

            // CurrentWeekEnd
            CurrentWeekEnd = DateTime.Now.AddDays((-(dayOfWeek - 7))).AddHours(-DateTime.Now.Hour + 23).AddMinutes(-DateTime.Now.Minute + 59).AddSeconds(-DateTime.Now.Second + 59);

            // NextWeekEnd
            NextWeekEnd = DateTime.Now.AddDays((-(dayOfWeek - 14))).AddHours(-DateTime.Now.Hour + 23).AddMinutes(-DateTime.Now.Minute + 59).AddSeconds(-DateTime.Now.Second + 59);
        }

        #endregion

        #region Properties

        /// <summary>
        /// Start of current month.
        /// </summary>
        public static DateTime CurrentMonthStart;

        /// <summary>
        /// End of current month.
        /// </summary>
        public static DateTime CurrentMonthEnd;

        /// <summary>
        /// Start of last month.
        /// </summary>
        public static DateTime LastMonthStart;

        /// <summary>
        /// End of next month.
        /// </summary>
        public static DateTime NextMonthEnd;

        /// <summary>
        /// Start of last week.
        /// </summary>
        public static DateTime LastWeekStart;

        /// <summary>
        /// Start of current week.
        /// </summary>
        public static DateTime CurrentWeekStart;

        /// <summary>
        /// End of current week.
        /// </summary>
        public static DateTime CurrentWeekEnd;

        /// <summary>
        /// End of next week.
        /// </summary>
        public static DateTime NextWeekEnd;
        #endregion
    }
}

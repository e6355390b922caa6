/*
 * Converts a DateTime to UTC and maps the default value to DateTime.MinValue.
 */
using System;

namespace braraVio.Tools.Pdf.Shared.Extensions
{
    public static class DateTimes
    {
        public static DateTime ToUtcOrMin(this DateTime dt)
        {
            // The default check runs first so an unset value is not shifted by ToUniversalTime;
            // Unspecified values keep their clock time and are only relabelled as UTC.
            DateTime result = dt == new DateTime() 
                ? DateTime.MinValue 
                : dt.Kind switch
                {
                    DateTimeKind.Utc => dt,
                    DateTimeKind.Local => dt.ToUniversalTime(),
                    _ => DateTime.SpecifyKind(dt, DateTimeKind.Utc)
                };
            
            return result;
        }
    }
}

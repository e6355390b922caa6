using System;
using System.Linq;
using System.Text;

namespace braraVio.Launcher.Shared.Extensions
{
    /// <summary>
    /// Provides extension methods for integer values.
    /// </summary>
    public static class Integers
    {
        /// <summary>
        /// Generates a formatted end session message with exit code and timestamp.
        /// </summary>
        /// <param name="exitCode">The exit code to display in the session end message.</param>
        /// <returns>
        /// A formatted string containing a separator line, session end timestamp (yyyy-MM-dd HH:mm:ss.fff),
        /// exit code, and another separator line.
        /// </returns>
        public static string EndSession(this int exitCode)
        {
            // Output is a closing block of four lines: 80 dashes, the local end time, the exit
            // code, then 80 equals signs. Any exit code, including negative values, is written as
            // its plain decimal form.
            StringBuilder Builder = new StringBuilder();
            Builder.AppendLine(new string('-', 80));
            Builder.AppendLine($"Session beendet: {DateTime.Now:yyyy-MM-dd HH:mm:ss.fff}");
            Builder.AppendLine($"Exit-Code: {exitCode}");
            // Append rather than AppendLine, so the block ends without a trailing newline and the
            // caller decides what follows the last separator.
            Builder.Append(new string('=', 80));
            return Builder.ToString();
        }
    }
}

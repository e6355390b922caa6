/*
 * Maps between log4net levels and the names stored in user properties. ConvertToString output,
 * once lowercased, matches a ConvertToLevel case, so the six supported levels round-trip.
 */
using System;
using log4net.Core;

namespace braraVio.Shared.Logging.DbService
{
    public class LevelConverter
    {
        public static Level ConvertToLevel(string level)
        {
            // Matching ignores case; any other text, such as "trace", falls back to Warn instead
            // of failing.
            switch (level.ToLower())
            {
                case "off":
                    return Level.Off;
                case "debug":
                    return Level.Debug;
                case "info":
                    return Level.Info;
                case "warn":
                    return Level.Warn;
                case "error":
                    return Level.Error;
                case "fatal":
                    return Level.Fatal;
                default:
                    return Level.Warn;
            }
        }

        public static string ConvertToString(Level level)
        {
            // Compared by numeric Value, so any Level with the same value as a built-in one maps
            // to its name; levels outside these six throw.
            if (level.Value == Level.Off.Value)
                return "Off";
            if (level.Value == Level.Debug.Value)
                return "Debug";
            if (level.Value == Level.Info.Value)
                return "Info";
            if (level.Value == Level.Warn.Value)
                return "Warn";
            if (level.Value == Level.Error.Value)
                return "Error";
            if (level.Value == Level.Fatal.Value)
                return "Fatal";
            throw new ArgumentOutOfRangeException("Level is not valid.");
        }
    }
}

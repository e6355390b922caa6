/*
 * Holds string constants for the log4net config file path and a log property key.
 */
namespace braraVio.Tools.Pdf.Shared.Constants;

public class Log
{
    public const string ConfigFile = @"\log4net.config";
}

public class Property
{
    public const string LogMethod = "method";

}

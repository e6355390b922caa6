/*
 * Outlook table filter that keeps items starting at or after {0} and ending by {1}.
 */
namespace braraVio.Outlook.Synchronisation.API.Constants.Outlook
{
    public class OlExpression
    {
        public const string TableStartEndFilter = "[Start] >= '{0}' AND [End] <= '{1}'";
    }
}

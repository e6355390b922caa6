/*
 * Fixed lowercase keys for the start, config and view ribbon categories.
 */
namespace braraVio.ePost.Contracts
{
    public static class RibbonCategories
    {
        public static readonly string Start = "start";
        public static readonly string Config = "config";
        public static readonly string View = "view";
    }
}

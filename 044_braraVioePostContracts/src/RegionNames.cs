/*
 * Fixed string keys naming the ribbon, elements and content regions; each value matches its field
 * name.
 */
namespace braraVio.ePost.Contracts
{
    public static class RegionNames
    {
        public static readonly string RibbonRegion = "RibbonRegion";
        public static readonly string ElementsRegion = "ElementsRegion";
        public static readonly string ContentRegion = "ContentRegion";
    }
}

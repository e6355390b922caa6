/*
 * Names the three kinds of collection change: adding, removing and clearing.
 */
namespace braraVio.ePost.Filing
{
    public enum CollectionChangeOperation
    {
        Add,
        Remove,
        Clear,
    }

}

/*
 * Holds text content to be printed.
 */
namespace braraVio.ePost.Contracts
{
    public sealed class PrintingInfo
    {
        public string Content { get; set; }
    }
}

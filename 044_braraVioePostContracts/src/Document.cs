/*
 * Pairs a file name with the file's raw content bytes.
 */
namespace braraVio.ePost.Contracts
{
    public sealed class Document
    {
        public string Filename { get; set; }

        public byte[] Bytes { get; set; }
    }
}

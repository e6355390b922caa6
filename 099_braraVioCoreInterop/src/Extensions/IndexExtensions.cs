using braraVio.Interop.DbServer;

namespace braraVio.Core.Interop.Extensions
{
    /// <summary>
    /// The parser request of an index, which the SQL export engine (003) names through this class.
    /// </summary>
    public static class IndexExtensions
    {
        public static ParserRequest ParserRequest(this Index self) => self.ParserRequest;
    }
}

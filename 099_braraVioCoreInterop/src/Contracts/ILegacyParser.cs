using braraVio.Core.Parser.Contracts;

namespace braraVio.Core.Interop.Contracts
{
    /// <summary>
    /// The expression parser of an open legacy database.
    /// </summary>
    public interface ILegacyParser : IParser
    {
    }
}

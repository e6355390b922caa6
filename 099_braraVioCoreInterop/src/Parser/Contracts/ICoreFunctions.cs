using System.Collections.Generic;

namespace braraVio.Core.Parser.Contracts
{
    /// <summary>The functions that the parser knows, kept in the cache by ParserProxy.</summary>
    public interface ICoreFunctions : IEnumerable<ICoreFunction>
    {
    }
}

using System;

namespace braraVio.Core.Parser.Contracts
{
    /// <summary>
    /// Checks expressions and creates requests that evaluate them.
    /// </summary>
    public interface IParser : IDisposable
    {
        ICoreFunctions CoreFunctions { get; }

        int CheckExpression(string expression, out int errorNumber);

        IParserRequest CreateRequest(string expression, CreateRequestOption options = CreateRequestOption.None);
    }
}

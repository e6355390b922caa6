using System;
using braraVio.Core.Parser.Contracts.ComponentModel;

namespace braraVio.Core.Parser.Contracts
{
    /// <summary>
    /// A parsed expression, ready to be evaluated.
    /// </summary>
    public interface IParserRequest : IDisposable
    {
        string Expression { get; set; }

        Array UsedFields { get; }

        object Evaluate(FieldEvalMode mode = FieldEvalMode.None);

        object EvaluateDummy();
    }
}

using braraVio.Data.Contracts.Collections;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// The collection of <see cref="ISumExpression"/> elements.
    /// </summary>
    public interface ISumExpressions : IDataCollection<ISumExpression>
    {
        ISumExpression this[string name] { get; }

        ITableDescriptor Table { get; }
    }
}

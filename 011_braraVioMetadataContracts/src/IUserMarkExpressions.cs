using braraVio.Data.Contracts.Collections;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// The collection of <see cref="IUserMarkExpression"/> elements.
    /// </summary>
    public interface IUserMarkExpressions : IOrderedDataCollection<IUserMarkExpression>
    {
        IUserMarkExpression this[string name] { get; }

        ITableDescriptor Table { get; }
    }
}

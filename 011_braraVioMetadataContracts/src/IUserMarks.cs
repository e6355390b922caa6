using braraVio.Data.Contracts.Collections;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// The collection of <see cref="IUserMark"/> elements.
    /// </summary>
    public interface IUserMarks : IDataCollection<IUserMark>
    {
        IUserMark this[string name] { get; }

        ITableDescriptor Table { get; }
    }
}

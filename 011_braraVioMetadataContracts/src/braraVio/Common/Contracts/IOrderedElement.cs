namespace braraVio.Common.Contracts
{
    /// <summary>
    /// An element that keeps its place in an ordered collection.
    /// </summary>
    public interface IOrderedElement
    {
        int Position { get; set; }
    }
}

namespace braraVio.ePost.Contracts
{
    /// <summary>
    /// Removes a filed document from the view that shows it.
    /// </summary>
    public interface IDocumentManager
    {
        bool TryRemoveDocument(object document);
    }
}

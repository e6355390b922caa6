namespace braraVio.Metadata.Contracts.Models.Entities
{
    /// <summary>
    /// An entity of the metadata model whose translations are loaded through the open data context.
    /// </summary>
    public interface IModelEntity
    {
        T LoadTranslations<T>(object context);
    }
}

using braraVio.Data.Contracts.Entity;

namespace braraVio.Metadata.Entity
{
    /// <summary>
    /// A property group of the metadata database (for example the global "Database.Settings").
    /// </summary>
    public interface IOrgDataProperties : IDataProperties
    {
    }
}

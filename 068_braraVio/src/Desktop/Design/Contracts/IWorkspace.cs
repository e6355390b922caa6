using braraVio.Data.Contracts.Entity;

namespace braraVio.Desktop.Design.Contracts
{
    /// <summary>
    /// A workspace of the desktop design data.
    /// </summary>
    public interface IWorkspace : IDataEntityBase
    {
    }
}

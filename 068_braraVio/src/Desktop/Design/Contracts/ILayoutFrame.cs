using braraVio.Data.Contracts.Entity;

namespace braraVio.Desktop.Design.Contracts
{
    /// <summary>
    /// A layout frame (the form of a table) of the desktop design data.
    /// </summary>
    public interface ILayoutFrame : IDataEntityBase
    {
    }
}

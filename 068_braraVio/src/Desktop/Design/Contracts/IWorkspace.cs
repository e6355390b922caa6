using braraVio.Data.Contracts.Entity;

namespace braraVio.Desktop.Design.Contracts
{
    /// <summary>
    /// A workspace of the desktop design data.
    /// </summary>
    public interface IWorkspace : IDataEntityBase
    {
        // The title and the expressions that 103's workspace export sets.
        string Title { get; set; }

        string TitleExpression { get; set; }

        string ViewStateExpression { get; set; }
    }
}

/*
 * Exposes, through Source, the ISelectionStep associated with an item.
 */
namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts
{
    public interface ISelectionSource
    {
        ISelectionStep Source { get; }
    }
}

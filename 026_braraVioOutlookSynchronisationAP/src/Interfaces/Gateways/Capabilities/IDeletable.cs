using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities
{
    /// <summary>
    /// An element that can be deleted after it was filed.
    /// </summary>
    public interface IDeletable
    {
        Task DeleteAsync();
    }
}

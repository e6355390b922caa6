using System.ComponentModel;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components
{
    /// <summary>
    /// A view model that tells the view of changed properties.
    /// </summary>
    public interface INotifierOld : INotifyPropertyChanged
    {
    }
}

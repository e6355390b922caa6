namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Controls
{
    /// <summary>
    /// The notice that the task pane shows in place of filing when the licence is missing.
    /// </summary>
    public interface IMissingLicenceControl
    {
    }
}

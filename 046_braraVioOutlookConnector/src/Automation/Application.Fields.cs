using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Controls;

namespace braraVio.Outlook.Connector.Automation
{
    public sealed partial class Application
    {
        /// <summary>The add-in's task pane, which shows the missing licence.</summary>
        private readonly IFilingTaskPane _nativeFilingPane;

        /// <summary>Outlook and the target folders of the sync.</summary>
        private readonly IOutlookBaseRepository _olBaseRepository;
    }
}

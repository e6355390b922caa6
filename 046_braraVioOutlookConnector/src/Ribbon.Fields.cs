using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Controls;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;

namespace braraVio.Outlook.Connector;

public partial class Ribbon
{
    /// <summary>The task pane that the ribbon shows and hides.</summary>
    private readonly IFilingTaskPane _filingPane;

    /// <summary>The Outlook items that the user selected, which the ribbon's buttons act on.</summary>
    private readonly IElementSelectionSource _selectionSource;

    /// <summary>The Outlook folders of the sync, which a check before filing sets.</summary>
    private IOutlookBaseRepository _olBaseRepository;
}

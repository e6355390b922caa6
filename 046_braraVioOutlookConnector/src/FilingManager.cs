using System.ComponentModel.Composition;
using braraVio.ePost.Filing;

namespace braraVio.Outlook.Connector
{
    [Export(typeof(IFilingManager))]
    public sealed partial class FilingManager : IFilingManager
    {
    }
}

using System;
using System.Threading;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.Gateways.Files
{
    /// <summary>
    /// A meeting answer is filed, not synchronised: like a message it has no rows and no folder of its own.
    /// </summary>
    internal sealed partial class OutlookMeeting
    {
        public override Task RetrieveOlItems(string[,] fieldMappings, CancellationToken token)
        {
            throw new NotSupportedException();
        }

        public override Microsoft.Office.Interop.Outlook.Folder GetCurrentFolder()
        {
            throw new NotSupportedException();
        }
    }
}

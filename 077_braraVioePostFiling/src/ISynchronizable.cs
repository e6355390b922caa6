/*
 * Outlook synchronization contract that holds retrieved items as rows of object arrays, an
 * organization id and table name, and a recurrence flag. It retrieves items asynchronously from a
 * two-dimensional field mapping, taking a cancellation token, and returns the current Outlook
 * folder.
 */
using Microsoft.Office.Interop.Outlook;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;

namespace braraVio.ePost.Filing
{
    public interface ISynchronizable
    {
        List<object[]> OlItems { get; }
        string OrgId { get; set; }
        string OrgTableName { get; set; }
        bool IsRecurring { get; set; }
        Task RetrieveOlItems(string[,] fieldMappings, CancellationToken token);
        Folder GetCurrentFolder();
    }
}

using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities
{
    /// <summary>
    /// An Outlook item that can be synchronised with a record: the record it is linked to and its
    /// values as rows of objects.
    /// </summary>
    public interface ISynchronizable
    {
        string OrgId { get; set; }
        string OrgTableName { get; set; }
        bool IsRecurring { get; set; }
        List<object[]> OlItems { get; }
        Task RetrieveOlItems(string[,] fieldMappings, CancellationToken token);
    }
}

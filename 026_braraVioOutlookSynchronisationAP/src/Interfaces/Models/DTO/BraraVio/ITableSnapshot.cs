using System.Collections.Generic;
using braraVio.Interop.DbServer;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio
{
    /// <summary>
    /// What the table-structure snapshot read of one table.
    /// </summary>
    public interface ITableSnapshot
    {
        string Name { get; set; }
        bool CanWrite { get; set; }
        string DisplayName { get; set; }
        Table PrimaryMaster { get; set; }
        Dictionary<string, object> Properties { get; set; }
    }
}

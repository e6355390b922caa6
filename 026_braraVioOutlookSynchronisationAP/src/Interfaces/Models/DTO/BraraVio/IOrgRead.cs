using System;
using braraVio.Interop.DbServer;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio
{
    /// <summary>
    /// One read of a CRM table through Table.GetValues.
    /// </summary>
    public interface IOrgRead
    {
        Table Table { get; set; }
        Array Fields { get; set; }
        int Count { get; set; }
        OrgDbGetValuesEnum Options { get; set; }
        object Filter { get; set; }
    }
}

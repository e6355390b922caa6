using System;
using System.Collections.Generic;
using Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Outlook
{
    /// <summary>
    /// One read of an Outlook folder through its Table.
    /// </summary>
    public interface IOlRead
    {
        KeyValuePair<string, string[,]> FieldMappingsPair { get; set; }
        object TableContents { get; set; }
        Folder TargetFolder { get; set; }
        Action<Table, string[,]> AddColumns { get; set; }
        object Filter { get; set; }
    }
}

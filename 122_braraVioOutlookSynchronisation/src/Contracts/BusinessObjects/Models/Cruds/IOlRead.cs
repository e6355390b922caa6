/*
 * Bundles the inputs for reading an Outlook folder table: the target folder, a keyed field-mapping
 * grid, a filter, a contents option and a column-setup callback.
 */
using System.Collections.Generic;
using System;

namespace braraVio.Outlook.Synchronisation.Contracts.BusinessObjects.Models.Cruds
{
    public interface IOlRead
    {
        KeyValuePair<string, string[,]> FieldMappingsPair { get; set; }
        object TableContents { get; set; }
        Microsoft.Office.Interop.Outlook.Folder TargetFolder { get; set; }
        Action<Microsoft.Office.Interop.Outlook.Table, string[,]> AddColumns { get; set; }
        object Filter { get; set; }
    }
}

/*
 * Holds the inputs of an Outlook read as settable properties: a named field-mapping matrix, a
 * target folder, a filter, table contents and a callback that adds columns to an Outlook table.
 */
using System;
using System.Collections.Generic;
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.Contracts.BusinessObjects.Models.Cruds;

namespace braraVio.Outlook.Synchronisation.BusinessObjects.Models.Cruds
{
    internal class OlRead: IOlRead
    {
        public KeyValuePair<string, string[,]> FieldMappingsPair { get; set; }
        public object TableContents { get; set; }
        public Folder TargetFolder { get; set; }
        public Action<Table, string[,]> AddColumns { get; set; }
        public object Filter { get; set; }
    }
}

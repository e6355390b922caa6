/*
 * Bundles the inputs for reading database-table records: the table, a field array, a row count,
 * retrieval options and a filter.
 */
using braraVio.Interop.DbServer;
using System;

namespace braraVio.Outlook.Synchronisation.Contracts.BusinessObjects.Models.Cruds
{
    public interface IOrgRead
    {
        Table Table { get; set; }
        Array Fields { get; set; }
        int Count { get; set; }
        OrgDbGetValuesEnum Options { get; set; }
        object Filter { get; set; }
    }
}

/*
 * Carries the arguments of a database read as settable properties: the table, the field array, a
 * record count, value-format options and a filter object.
 */
using System;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.Contracts.BusinessObjects.Models.Cruds;

namespace braraVio.Outlook.Synchronisation.BusinessObjects.Models.Cruds
{
    internal class OrgRead : IOrgRead
    {
        public Table Table { get; set; }
        public Array Fields { get; set; }
        public int Count { get; set; }
        public OrgDbGetValuesEnum Options { get; set; }
        public object Filter { get; set; }
    }
}
